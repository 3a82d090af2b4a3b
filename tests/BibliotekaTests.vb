''' <summary>
''' Checks three behaviours of the shared library code through the program's own forms. A setting
''' changed in the options grid and saved replaces its default. Status lines keep their order and
''' take their colour from a two-character prefix that is then dropped from the text. An error
''' reaches the status log only while _Bledy_Do_Statusu is True. Each test puts back the setting,
''' log or flag it changes, so later tests start from the same state.
''' </summary>
Public Class BibliotekaTests
    <Fact>
    Sub Wartosc_zmieniona_w_oknie_opcji_zastepuje_domyslna()
        Const Nazwa As String = "Czy pokazywać informacje o duplikatach"
        ' Reading Forma matters only for what it does: Form1 is created and shown before the
        ' options form opens.
        Dim Okno As Form1 = Forma
        ' Removing the stored value first makes the read below return the default, "Tak".
        Ustaw(Nazwa, Nothing)
        Assert.Equal("Tak", JK_Rejestry.Rejestr_Odczytaj(Nazwa, False))
        Try
            Using Opcje As New Form_Opcje
                Opcje.Show()
                ' Single fails the test if the setting's name is in column 1 of no row, or of more
                ' than one row.
                Dim Wiersz = Opcje.DGV.Rows.Cast(Of DataGridViewRow).Single(Function(w) w.Cells(1).Value = Nazwa)
                Assert.IsType(Of DataGridViewComboBoxCell)(Wiersz.Cells(2))
                Wiersz.Cells(2).Value = "Nie"
                Opcje.Button_Zapisz.PerformClick()
            End Using
            Assert.Equal("Nie", JK_Rejestry.Rejestr_Odczytaj(Nazwa, False))
        Finally
            Ustaw(Nazwa, Nothing)
        End Try
    End Sub

    <Fact>
    Sub Dziennik_pokazuje_linie_po_kolei_w_kolorach_prefiksow()
        Form_Status_Kasuj_Poprzedne_Statusy()
        For Each Linia In {"#ZA", "#CB", "#NC", "#PD", "#SE", "F"}
            Form_Status_Dodaj_Opis(Linia, False, "", False, False)
        Next
        ' "#ZA" shows as "A", so the two-character prefix is dropped; "F" has no prefix and is
        ' kept as it is.
        Assert.Equal({"A", "B", "C", "D", "E", "F"}, Linie())
        Assert.Equal({Color.Green, Color.Red, Color.Blue, Color.Orange, Color.Gray, Color.Black},
                     Module_Form_Status.Lista_Statusow.Items.Cast(Of ListViewItem).Select(Function(l) l.ForeColor))
        Form_Status_Kasuj_Poprzedne_Statusy()
        Assert.Empty(Linie())
    End Sub

    <Fact>
    Sub Blad_trafia_do_dziennika_tylko_gdy_Bledy_Do_Statusu()
        _Bledy_Do_Komunikatu = False
        Form_Status_Kasuj_Poprzedne_Statusy()
        Try
            _Bledy_Do_Statusu = False
            _Bledy_Obsluga_Komunikatow_Catch("#CPierwszy", New Exception("e1"))
            Assert.Empty(Linie())
            _Bledy_Do_Statusu = True
            _Bledy_Obsluga_Komunikatow_Catch("#CDrugi", New Exception("e2"))
            ' The "#C" prefix is dropped from "#CDrugi", and the exception message follows after
            ' ": ".
            Assert.Equal({"Drugi: e2"}, Linie())
        Finally
            ' The flag is set back to True whether or not the asserts pass.
            _Bledy_Do_Statusu = True
        End Try
    End Sub
End Class
