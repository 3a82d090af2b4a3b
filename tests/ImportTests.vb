''' <summary>
''' Runs the whole import against the PostgreSQL Optima database. The constructor runs before each
''' test. It empties the document tables and makes sure contractors K1 and K2, goods T1 and T2 and
''' the PROJEKT attribute exist. Importuj loads a workbook and clicks the save button as a user
''' would, then returns the status log. Dokument reads one saved header together with the codes of
''' its payer and recipient. The tests cover a first import and its repeat, a duplicate already in
''' the database, unknown goods and contractors, and a bad document symbol.
''' </summary>
Public Class ImportTests
    Sub New()
        ' RESTART IDENTITY makes the ids start again on every run. ON CONFLICT DO NOTHING lets the
        ' same inserts run again on a database that already has these rows.
        Tabela("TRUNCATE cdn.TraNag, cdn.TraElem, cdn.DokAtrybuty RESTART IDENTITY;
                INSERT INTO cdn.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_NipKraj) VALUES ('K1', 'Kontrahent 1', 'PL'), ('K2', 'Kontrahent 2', 'DE') ON CONFLICT DO NOTHING;
                INSERT INTO cdn.Towary (Twr_Kod, Twr_Nazwa) VALUES ('T1', 'Towar 1'), ('T2', 'Towar 2') ON CONFLICT DO NOTHING;
                INSERT INTO cdn.DefAtrybuty (DeA_Kod) VALUES ('PROJEKT') ON CONFLICT DO NOTHING")
    End Sub

    ''' <summary>Loads the file and clicks the import button, as the user does; returns the status log.</summary>
    Private Function Importuj(Plik As String) As String()
        Assert.True(Wczytaj(Plik))
        Form_Status_Kasuj_Poprzedne_Statusy()
        ' The button is turned on by hand before the click, and the assertion after it expects the
        ' import to turn it off again.
        Forma.Button_Zapisz.Enabled = True
        Forma.Button_Zapisz.PerformClick()
        Assert.False(Forma.Button_Zapisz.Enabled)
        Return Linie()
    End Function

    Private Function Dokument(NumerObcy As String) As DataRow
        ' Rows(0) throws when no header has this foreign number, so a document that was not saved
        ' fails the test here.
        Return Tabela("SELECT n.*, p.Knt_Kod AS pod, o.Knt_Kod AS odb FROM cdn.TraNag n JOIN cdn.Kontrahenci p ON p.Knt_KntId = n.TrN_PodId " &
                      "JOIN cdn.Kontrahenci o ON o.Knt_KntId = n.TrN_OdbId WHERE TrN_NumerObcy = $1", NumerObcy).Rows(0)
    End Function

    <Fact>
    Sub Import_zapisuje_dwa_dokumenty_a_ponowny_pomija_duplikaty()
        Dim Log = Importuj("dane.xlsx")
        ' Skip(1) drops the first line that starts with either prefix. Only the two saved
        ' documents and the demo-limit notice are compared.
        Assert.Equal({"Zapisano dokument: FA/1/2026", "Zapisano dokument: FA/2/2026", "Wersja DEMO zapisuje tylko 2 dokumenty!"},
                     Log.Where(Function(l) l.StartsWith("Zapisano") OrElse l.StartsWith("Wersja DEMO")).Skip(1))
        Assert.Equal("Koniec importu.", Log.Last)
        Dim D1 = Dokument("D/1")
        Assert.Equal({"FA/1/2026", "K1", "K2", "Kontrahent 1", "Kontrahent 2", ""},
                     {D1("TrN_NumerPelny"), D1("pod"), D1("odb"), D1("TrN_PodNazwa1"), D1("TrN_OdbNazwa1"), D1("TrN_Uwagi")})
        Assert.Equal({#3/31/2026#, #3/30/2026#}, {D1("TrN_DataWys"), D1("TrN_DataSprzedazy")})
        Assert.Equal({302000, 302, 1, 1, 1}, {D1("TrN_Rodzaj"), D1("TrN_TypDokumentu"), D1("TrN_SplitPay"), D1("TrN_Bufor"), D1("TrN_TypNB")})
        Dim D2 = Dokument("D/2")
        Assert.Equal({"K2", "K2", 0, 2}, {D2("pod"), D2("odb"), D2("TrN_SplitPay"), D2("TrN_TypNB")})
        ' concat_ws skips NULLs but keeps empty strings, so the empty description of D/2 shows as
        ' the double space after "Usługa B".
        Assert.Equal("D/1 T1 Usługa A Opis A 1 123.45 23 2|D/2 T2 Usługa B  1 100 0 1", String.Join("|", Tabela(
            "SELECT concat_ws(' ', TrN_NumerObcy, TrE_TwrKod, TrE_TwrNazwa, TrE_Opis, TrE_Ilosc, TrE_Cena, TrE_Stawka, TrE_Flaga) FROM cdn.TraElem JOIN cdn.TraNag ON TrN_TrNId = TrE_TrNId ORDER BY TrE_TrEId").
            Rows.Cast(Of DataRow).Select(Function(w) w(0))))
        Assert.Equal("D/1 PROJEKT A1", Tabela("SELECT concat_ws(' ', TrN_NumerObcy, DAt_Kod, DAt_WartoscTxt) FROM cdn.DokAtrybuty JOIN cdn.TraNag ON TrN_TrNId = DAt_TrNId").Rows.Cast(Of DataRow).Single()(0))

        ' The same file is imported again. D/1 and D/2 are found by their foreign numbers, and the
        ' header count stays at 2.
        Log = Importuj("dane.xlsx")
        Assert.Contains("Pomijam dokument (duplikacja): D/1", Log)
        Assert.Contains("Pomijam dokument (duplikacja): D/2", Log)
        Assert.Equal(2L, Tabela("SELECT count(*) FROM cdn.TraNag").Rows(0)(0))
    End Sub

    <Fact>
    Sub Nowy_dokument_przed_duplikatem_zostaje_zapisany()
        ' A bare header with only the foreign number D/2 is enough to make D/2 a duplicate. D/1,
        ' which comes before it, must still be saved.
        Tabela("INSERT INTO cdn.TraNag (TrN_NumerObcy) VALUES ('D/2')")
        Dim Log = Importuj("dane.xlsx")
        Assert.Contains("Pomijam dokument (duplikacja): D/2", Log)
        Assert.Contains("Zapisano dokument: FA/1/2026", Log)
        Assert.Equal("K1", Dokument("D/1")("pod"))
    End Sub

    <Fact>
    Sub Nieznany_towar_wstrzymuje_dokument_a_nieznany_kontrahent_to_jednorazowy()
        ' In bledy.xlsx, the unknown goods code TX stops only its own document, so exactly one
        ' header is saved.
        Dim Log = Importuj("bledy.xlsx")
        Assert.Contains(Log, Function(l) l.StartsWith("Błąd pozycji TX: "))
        Assert.Contains("Zapisano dokument: FA/1/2026", Log)
        Assert.Equal(1L, Tabela("SELECT count(*) FROM cdn.TraNag").Rows(0)(0))
        Dim E2 = Dokument("E/2")
        ' The unknown contractor is saved as "!NIEOKREŚLONY!" for both payer and recipient, while
        ' its name, K-NOWY, is kept in the header.
        Assert.Equal({"!NIEOKREŚLONY!", "K-NOWY", "!NIEOKREŚLONY!", 1}, {E2("pod"), E2("TrN_PodNazwa1"), E2("odb"), E2("TrN_SplitPay")})
    End Sub

    <Fact>
    Sub Zly_symbol_dokumentu_konczy_import_bledem()
        Ustaw("Symbol dokumentu FS", "XX")
        Try
            Assert.True(Wczytaj("dane.xlsx"))
            Form_Status_Kasuj_Poprzedne_Statusy()
            ' Generuj_Dokumenty is called directly, so its False result can be checked. The error
            ' names DokDefinicje, and no header may be written.
            Assert.False(GenerujDokumenty.Generuj_Dokumenty(Forma))
            Assert.Contains(Linie(), Function(l) l.StartsWith("Błąd!: ") AndAlso l.Contains("DokDefinicje"))
            Assert.Equal(0L, Tabela("SELECT count(*) FROM cdn.TraNag").Rows(0)(0))
        Finally
            ' Removing the setting brings back the default symbol for the tests that follow.
            Ustaw("Symbol dokumentu FS", Nothing)
        End Try
    End Sub
End Class
