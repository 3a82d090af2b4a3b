''' <summary>
''' Checks how the program starts. A new Form1 with a reachable database has Tag True, its title,
''' the load button on, the import button off, the options form shown, eight settings in the "Arkusz
''' danych" group and the default sheet name "Raport". Ustal_Connection with an unreachable server
''' leaves the form's Tag False. A minimized window leaves the taskbar, and a double-click on the
''' tray icon brings it back.
''' </summary>
Public Class StartTests
    <Fact>
    Sub Form1_otwiera_sie_z_ustawieniami_i_wylaczonym_importem()
        Using Okno As New Form1
            Okno.Show()
            Assert.Equal(True, Okno.Tag)
            Assert.Equal("Import HA Evbeto", Okno.Text)
            Assert.True(Okno.Button_Wczytaj.Enabled)
            Assert.False(Okno.Button_Zapisz.Enabled)
            Assert.True(Okno._Form_Opcje.Visible)
            Assert.Equal(8, JK_Module1.MyApp_Par_Dodatkowe.Parametry.Where(Function(p) p.Grupa = "Arkusz danych").Count)
            Assert.Equal("Raport", JK_Rejestry.Rejestr_Odczytaj("Nazwa arkusza do importu", False))
        End Using
    End Sub

    <Fact>
    Sub Bez_bazy_Tag_zostaje_False()
        Dim Ustawienie As String = Module_JK_Tabele.Polaczenie_Optima
        ' Nothing listens on port 1, so the connection fails. The real connection string is kept
        ' and restored in Finally, so later tests reach the real database again.
        Module_JK_Tabele.Polaczenie_Optima = "Host=localhost;Port=1;Database=optima;Username=postgres;Password=postgres"
        Try
            Dim Okno As New Form
            Module_JK_Tabele.Ustal_Connection(Okno, "KB;KP", False)
            Assert.Equal(False, Okno.Tag)
        Finally
            Module_JK_Tabele.Polaczenie_Optima = Ustawienie
        End Try
    End Sub

    <Fact>
    Sub Zminimalizowane_okno_znika_z_paska_a_dwuklik_w_zasobniku_je_przywraca()
        ' OnSizeChanged is protected, so reflection is used to run the resize handling that a real
        ' window would trigger on minimizing.
        Dim Zmiana_Rozmiaru = GetType(Control).GetMethod("OnSizeChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Using Okno As New Form1
            Okno.WindowState = FormWindowState.Minimized
            Zmiana_Rozmiaru.Invoke(Okno, {EventArgs.Empty})
            Assert.False(Okno.ShowInTaskbar)
            GetType(Form1).GetMethod("NotifyIcon1_MouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Okno, {Nothing, Nothing})
            ' The size handling runs again after the double-click, so it sees the restored state
            ' before WindowState and ShowInTaskbar are checked.
            Zmiana_Rozmiaru.Invoke(Okno, {EventArgs.Empty})
            Assert.Equal(FormWindowState.Normal, Okno.WindowState)
            Assert.True(Okno.ShowInTaskbar)
        End Using
    End Sub
End Class
