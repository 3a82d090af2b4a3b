<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the tests share: Form1 as the program makes it, its load function, the status log, the settings and the database.</summary>
Module Wspolne
    ''' <summary>
    ''' My.Forms returns one shared Form1 for every test. It is shown only when it is not visible,
    ''' and DoEvents then lets waiting window messages run before the form is used.
    ''' </summary>
    Public ReadOnly Property Forma As Form1
        Get
            Dim Okno As Form1 = JK_Import_HA_Evbeto.My.MyProject.Forms.Form1
            If Not Okno.Visible Then Okno.Show() : Application.DoEvents()
            Return Okno
        End Get
    End Property

    Public Function Wczytaj(Plik As String) As Boolean
        ' The loading method is private, so reflection calls it with a path in the Dane folder
        ' next to the test assembly.
        Dim Funkcja = GetType(Form1).GetMethod("Wczytaj_plik_XLS_Evbeto_dekoduj_dane", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return Funkcja.Invoke(Forma, {IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Dane", Plik)})
    End Function

    Public Function Linie() As String()
        ' The status list does not exist until the status window has been made; until then the log
        ' counts as empty.
        If Module_Form_Status.Lista_Statusow Is Nothing Then Return {}
        Return Module_Form_Status.Lista_Statusow.Items.Cast(Of ListViewItem).Select(Function(l) l.Text).ToArray
    End Function

    ''' <summary>Saves a setting's value; Nothing removes it, so that the default applies.</summary>
    Public Sub Ustaw(Nazwa As String, Wartosc As String)
        If Wartosc IsNot Nothing Then JK_Rejestry.Rejestr_Zapisz(Nazwa, Wartosc) : Return
        ' The key path comes from JK_Rejestry's private static Klucz. Its HKEY_CURRENT_USER\
        ' prefix is cut off so that it can be opened under CurrentUser. DeleteValue with False
        ' does nothing when the value is missing.
        Dim Klucz As String = GetType(JK_Rejestry).GetProperty("Klucz", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Using Wartosci = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Klucz.Substring("HKEY_CURRENT_USER\".Length))
            Wartosci.DeleteValue(Nazwa, False)
        End Using
    End Sub

    Public Function Tabela(Zapytanie As String, ParamArray Wartosci() As Object) As DataTable
        Dim Wynik As New DataTable
        ' Each extra value is added as a positional Npgsql parameter, so $1 in the query takes the
        ' first one. Fill also runs statements that return no rows, such as the TRUNCATE script.
        Using Adapter As New Npgsql.NpgsqlDataAdapter(Zapytanie, Module_JK_Tabele.Polaczenie_Optima)
            For Each Wartosc In Wartosci
                Adapter.SelectCommand.Parameters.Add(New Npgsql.NpgsqlParameter With {.Value = Wartosc})
            Next
            Adapter.Fill(Wynik)
        End Using
        Return Wynik
    End Function
End Module
