''' <summary>
''' Checks how Form1's private loading method turns the test workbooks into the document list kept
''' in GenerujDokumenty._Dokumenty_HA. dane.xlsx gives four documents. Their dates, contractors,
''' split payment, net or gross type, attributes and items are checked field by field. dane.xls is
''' read with the option that also copies attributes into the description. jeden.xlsx, with a single
''' data row, still gives one document. A sheet name that the workbook lacks makes the load fail and
''' leaves the list Nothing.
''' </summary>
Public Class WczytywanieTests
    <Fact>
    Sub Arkusz_xlsx_staje_sie_dokumentami()
        Assert.True(Wczytaj("dane.xlsx"))
        Assert.Equal("Odczytano plik.", Forma.TSL_Status.Text)
        Dim D = GenerujDokumenty._Dokumenty_HA.Dokumenty_HA
        Assert.Equal({"D/1", "D/2", "D/3", "D/4"}, D.Select(Function(x) x.NumerPelny))
        With D(0)
            ' The document and issue dates are 31 March, the operation date is 30 March and the
            ' due date is 14 April.
            Assert.Equal({#3/31/2026#, #3/31/2026#, #3/30/2026#, #4/14/2026#}, {.Data_Dokumentu, .Data_Wystawienia, .Data_Operacji, .Termin})
            Assert.Equal({"K1", "K2"}, {.Platnik.Kod, .Odbiorca.Kod})
            Assert.True(.MPP)
            Assert.Equal(Dokument_Typ_NB_Enum.Netto, .Typ_NB)
            Assert.Null(.Opis)
            Assert.Equal("PROJEKT=A1", String.Join(";", .Atrybuty.Lista.Select(Function(a) a.Kod & "=" & a.Wartosc)))
            Dim P = .Pozycje.Single
            Assert.Equal({"T1", "Usługa A", "Opis A"}, {P.KodTowaru, P.Nazwa, P.Opis})
            Assert.Equal({123.45, 1, 23}, {P.CenaT, P.Ilosc, P.StawkaVAT})
            Assert.Equal(StawkaVAT_Flaga_Enum.Normalna, P.StawkaVAT_FLAGA)
        End With
        With D(1)
            Assert.False(.MPP)
            ' A row with no due date gives Date.MinValue, because Date is a value type and cannot
            ' be Nothing.
            Assert.Equal(Date.MinValue, .Termin)
            Assert.Equal("K2", .Odbiorca.Kod)
            Assert.Equal(Dokument_Typ_NB_Enum.Brutto, .Typ_NB)
            ' A document with no attributes has Lista set to Nothing, not to an empty list.
            Assert.Null(.Atrybuty.Lista)
            Assert.Equal(StawkaVAT_Flaga_Enum.ZW, .Pozycje(0).StawkaVAT_FLAGA)
        End With
        Assert.Equal(RodzajTransakcji_Enum.Odwrocony, D(2).RodzajTransakcji)
        Assert.Equal({"K1", "K1"}, {D(2).Odbiorca.Kod, D(3).Odbiorca.Kod})
        Assert.Equal({StawkaVAT_Flaga_Enum.NP, StawkaVAT_Flaga_Enum.NP}, {D(2).Pozycje(0).StawkaVAT_FLAGA, D(3).Pozycje(0).StawkaVAT_FLAGA})
        ' D(2) is the reverse-charge document: its rate is 0 and its flag is NP, while its price
        ' is still read as 50.5.
        Assert.Equal({0.0, 50.5, 8.5}, {D(2).Pozycje(0).StawkaVAT, D(2).Pozycje(0).CenaT, D(3).Pozycje(0).CenaT})
    End Sub

    <Fact>
    Sub Arkusz_xls_z_atrybutami_w_opisie()
        Const Opcja As String = "Dopisuj atrybuty dokumentu również do Opisu dokumentu <Tak/Nie>"
        Ustaw(Opcja, "Tak")
        Try
            Assert.True(Wczytaj("dane.xls"))
            Dim D = GenerujDokumenty._Dokumenty_HA.Dokumenty_HA
            Assert.Equal(4, D.Count)
            ' Each attribute is added to the description as "Kod:Wartosc" followed by a new line.
            ' D(1) has no attributes, so its Opis stays Nothing.
            Assert.Equal({"PROJEKT:A1" & vbNewLine, Nothing, "PROJEKT:B3" & vbNewLine}, {D(0).Opis, D(1).Opis, D(2).Opis})
        Finally
            Ustaw(Opcja, Nothing)
        End Try
    End Sub

    <Fact>
    Sub Jeden_wiersz_to_dokument_a_brak_arkusza_to_blad_odczytu()
        Assert.True(Wczytaj("jeden.xlsx"))
        Assert.Equal("J/1", GenerujDokumenty._Dokumenty_HA.Dokumenty_HA.Single.NumerPelny)
        ' The sheet name is changed after the first load, so the next load of dane.xlsx looks for
        ' a sheet called "Brak" and fails.
        Ustaw("Nazwa arkusza do importu", "Brak")
        Try
            Form_Status_Kasuj_Poprzedne_Statusy()
            Assert.False(Wczytaj("dane.xlsx"))
            Assert.Equal("Odczyt pliku z błędami!", Forma.TSL_Status.Text)
            Assert.Contains(Linie(), Function(l) l.StartsWith("Błąd dekodowania danych pliku: Brak arkusza Brak"))
            Assert.Null(GenerujDokumenty._Dokumenty_HA.Dokumenty_HA)
        Finally
            Ustaw("Nazwa arkusza do importu", Nothing)
        End Try
    End Sub
End Class
