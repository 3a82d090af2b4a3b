' Imports the rows queued in _Dokumenty_HA into the Optima database as trade documents through its
' COM objects, one document per run of consecutive rows sharing an order number. The parameter sub
' registers the import settings with defaults, sections and allowed values, and Generuj_Dokumenty
' reads some of them back by the same text keys. Generuj_Dokumenty logs in, loads the foreign
' numbers already stored in cdn.Tranag, and skips any row whose NumerPelny is among them. A
' document is opened in a fresh session when a new number appears, collects positions from each
' following row with that number, and is saved only when the next new number arrives or after the
' loop. The module fields Faktura, Faktury, Kontrahenci and JK_OPT_Sesja carry the pending
' document from one iteration to the next.
Imports System.Windows.Forms
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Module_Optima

Module GenerujDokumenty
    ''' <summary>
    ''' Input read by Generuj_Dokumenty. Each entry is one row with NumerPelny, payer, recipient,
    ''' positions and attributes. Only consecutive rows with the same NumerPelny are merged into one
    ''' document.
    ''' </summary>
    Public _Dokumenty_HA As New JK_Bibliotekax_4.JK_Struktury.Dokumenty_HA_Class

    ''' <summary>
    ''' Faktury is the collection the pending document was added to, and Faktura is that document.
    ''' Both are replaced each time a new order number opens a document, and the save after the loop
    ''' still reads them.
    ''' </summary>
    Public Faktury As CDNHlmn.DokumentyHaMag
    Public Faktura As CDNHlmn.IDokumentHaMag
    ''' <summary>
    ''' Contractor collection of the current session, re-created with every session. The two
    ''' contractor fields hold the last payer and recipient lookup results.
    ''' </summary>
    Public Kontrahenci As CDNBase.ICollection
    Public KontrahentPlatnik As CDNHeal.IKontrahent
    Public KontrahentOdbiorca As CDNHeal.IKontrahent
    Public Towary As CDNTwrb1.Towary
    Public Towar As CDNTwrb1.Towar

    ''' <summary>
    ''' Registers the import settings with default value, section and, for choice settings, the
    ''' allowed values. Generuj_Dokumenty reads some of them back through Rejestr_Odczytaj by the
    ''' exact key text, so a key renamed here must be renamed where it is read.
    ''' </summary>
    Sub MyApp_Par_Dodatkowe_dodaj_parametry_KNF_Generuj_Dokumenty_RO()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '---------------------------------------- Sekcja Wspólne ----------------------------------------------------------------------
        MyApp_Par_Dodatkowe.AddNew("Dopisuj atrybuty dokumentu również do Opisu dokumentu <Tak/Nie>", "Tak", "Wspólne", {"Tak", "Nie"}, Nothing)
        ' Read back as CzyWieleAtrybutow and passed to the attribute helper when document
        ' attributes are written.
        MyApp_Par_Dodatkowe.AddNew("Zakładaj wiele atrybutów dokumentu jeżeli wartość jest dłuższa niż 1024 znaków <Tak/Nie>", "Tak", "Wspólne", {"Tak", "Nie"}, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Zakładaj wiele atrybutów pozycji jeżeli wartość jest dłuższa niż 100 znaków <Tak/Nie>", "Tak", "Wspólne", {"Tak", "Nie"}, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Czy kontrolować istnienie zamówienia (sprawdzenie: Nr.zamówienia) <Tak/Nie>", "Tak", "Wspólne", {"Tak", "Nie"}, Nothing)
        ' Read back as CzyZapisacDoBufora. Buffering is on only when the value is TAK after
        ' trimming and upper-casing, so any other text saves documents with Bufor = 0.
        MyApp_Par_Dodatkowe.AddNew("Czy zapisywać dokumenty do Bufora <Tak/Nie>", "Tak", "Wspólne", {"Tak", "Nie"}, Nothing)
        '------------------------------------------------------------------------------------------------------------------------------

        MyApp_Par_Dodatkowe.AddNew("Waluta dokumentów", "EUR", "Nagłówek dokumentu", Nothing, Nothing)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '---------------------------------------- Sekcja Nagłówek dokumentu -----------------------------------------------------------
        MyApp_Par_Dodatkowe.AddNew("Kod kontrahenta jednorazowego", "!NIEOKREŚLONY!", "Nagłówek dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Nr zamówienia", "Identyfikator zamówienia", "Nagłówek dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Data sprzedaży", "Data sprzedaży", "Nagłówek dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Metoda płatności", "Typ płatności", "Nagłówek dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Na ile dni ustawić ważność rezerwacji zamówienia", "10", "Nagłówek dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Symbol dokumentu RO", "RO", "Nagłówek dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Domyślna forma płatności", "przelew", "Nagłówek dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu z nazwą aplikacji importującej", "Aplikacja", "Nagłówek dokumentu (atrybut)", Nothing, Nothing)
        ' A single value holds several attribute codes, separated by semicolons with spaces.
        MyApp_Par_Dodatkowe.AddNew("Dodatkowe atrybuty (rozdzielone średnikiem)", "P24_order_id; P24_order_session_id; Paczkomat_kod; Express", "Nagłówek dokumentu (atrybut)", Nothing, Nothing)
        '------------------------------------------------------------------------------------------------------------------------------

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '---------------------------------------- Sekcja Dane płatnika -----------------------------------------------------------
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Płatnik Imię", "Nazwa wysyłki", "Dane płatnika", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Płatnik Nazwisko", "Kupujący", "Dane płatnika", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Płatnik Miasto", "Miejscowość wysyłki", "Dane płatnika", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Płatnik Kod Pocztowy", "Kod pocztowy wysyłki", "Dane płatnika", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Płatnik Adres", "Adres wysyłki 1", "Dane płatnika", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Płatnik Adres 2", "Adres wysyłki 2", "Dane płatnika", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Płatnik Kraj", "Kraj wysyłki", "Dane płatnika", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Czy napisywać dane Płatnika z Optimy informacją z pliku <Tak/Nie>", "Nie", "Dane płatnika", {"Tak", "Nie"}, Nothing)
        '------------------------------------------------------------------------------------------------------------------------

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '---------------------------------------- Sekcja Dane odbiorcy -----------------------------------------------------------
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Odbiorca Imię", "Nazwa wysyłki", "Dane odbiorcy", Nothing, Nothing)
        ' The recipient columns default to the same shipping columns as the payer columns, so with
        ' defaults both parties are filled from the same data.
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Odbiorca Nazwisko", "Kupujący", "Dane odbiorcy", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Odbiorca Miasto", "Miejscowość wysyłki", "Dane odbiorcy", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Odbiorca Kod Pocztowy", "Kod pocztowy wysyłki", "Dane odbiorcy", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Odbiorca Adres", "Adres wysyłki 1", "Dane odbiorcy", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Odbiorca Adres 2", "Adres wysyłki 2", "Dane odbiorcy", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Odbiorca Kraj", "Kraj wysyłki", "Dane odbiorcy", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Czy napisywać dane Odbiorcy z Optimy informacją z pliku <Tak/Nie>", "Nie", "Dane odbiorcy", {"Tak", "Nie"}, Nothing)
        '------------------------------------------------------------------------------------------------------------------------

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '---------------------------------------- Sekcja Pozycje dokumentu ------------------------------------------------------------
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Kod towaru", "SKU", "Pozycje dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Cena", "Cena", "Pozycje dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Kwota rabatu", "Kwota rabatu", "Pozycje dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Ilość", "Liczba", "Pozycje dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Koszt wysyłki", "Wysyłka zamówień", "Pozycje dokumentu", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny Rabat na wysyłkę", "Rabat na wysyłkę", "Pozycje dokumentu", Nothing, Nothing)
        ' Choice setting with three allowed values. The default applies the discount to the whole
        ' order value.
        MyApp_Par_Dodatkowe.AddNew("Rabat pomniejsza cenę towaru czy wartość towaru czy wartość zamówienia?", "wartość zamówienia", "Pozycje dokumentu", {"cenę towaru", "wartość towaru", "wartość zamówienia"}, Nothing)
        '------------------------------------------------------------------------------------------------------------------------------

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '---------------------------------------- Sekcja Pozycje dokumentu (atrybut) -------------------------------------------------
        MyApp_Par_Dodatkowe.AddNew("Dodatkowe atrybuty pozycji (rozdzielone średnikiem)", "GRAWER_PEN_PRZOD; GRAWER_PEN_TYL; GRAWER_NA_PUD_PRZOD; GRAWER_NA_PUD_TYL; KOLOR_MALOWANIA; RODZAJ_PENDRIVE; POJEMNOSC_USB", "Pozycje dokumentu (atrybut)", Nothing, Nothing)
        '------------------------------------------------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Commits the current session, which writes the pending Faktura. A failure is shown and is not
    ''' rethrown, so Generuj_Dokumenty goes on to the next document.
    ''' </summary>
    Private Sub Zapis_Sesji()
        Try
            JK_OPT_Sesja.Save()

        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd!" + " (Zapis_Sesji)", ex, JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Blad)
            ' Sets the main form's status bar, independent of the form that called the import.
            Form1.TSL_Status.Text = "Błąd!" + " (Zapis_Sesji)"
            Form1.TSL_Status_Ustaw_Ikone(My.Resources.Resources.Uwaga_24x24, True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when login succeeds and the loop reaches its end, including an early stop at
    ''' the demo limit. It returns False after a failed login or an unhandled exception.
    ''' Forma_Wolajaca only receives status icon and text updates.
    ''' </summary>
    Public Function Generuj_Dokumenty(Optional Forma_Wolajaca As Form_Pusta = Nothing) As Boolean
        Dim _Return_Poprawnie_Wykonana_Funkcja As Boolean = False
        Try
            ' The login object is kept in JK_OPT_Login, and every later session is created from
            ' it. If login fails, only the red status is shown, and the function logs out and
            ' returns False.
            If JK_CDN_Logowanie_OPT("KB;HA", Nothing, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False) = True Then
                If Module_JK_Licencja._Czy_Wersja_Demo = True Then Form_Status_Dodaj_Opis("#CWersja DEMO zapisuje tylko 2 dokumenty!", False, "", False, False)
                Dim Liczba_Wygenerowanych_Dokumentow As Integer = 0
                ' This holds the number of the document currently open. A row with the same number
                ' adds positions to it instead of opening a new document.
                Dim Nr_Dokumentu_Temp As String = "" 'jeżeli jest zgodne z bazą to nie zapisujemy żadnych Dokumentów z niego
                ' The flag is also set to False right after each save. That stops the save after
                ' the loop from writing the same document twice when the demo limit ends the loop.
                Dim CzyDodawacDokument As Boolean = True 'jeżeli były jakiekolwiek błędy to nie zapisujemy żadnych Dokumentów
                Dim CzyZapisacDoBufora As Boolean = Rejestr_Odczytaj("Czy zapisywać dokumenty do Bufora <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK"
                Dim Kod_Kontrahenta_jednorazowego As String = Rejestr_Odczytaj("Kod kontrahenta jednorazowego", False).ToString.Trim
                Dim CzyWieleAtrybutow As Boolean = Rejestr_Odczytaj("Zakładaj wiele atrybutów dokumentu jeżeli wartość jest dłuższa niż 1024 znaków <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK"
                ' The upper-cased symbol is later matched against active document definitions by
                ' DDf_Symbol to pick the numbering.
                Dim Symbol_Numeracji As String = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu FS", False).ToString.Trim.ToUpper
                Dim Czy_pokazywac_duplikat As Boolean = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy pokazywać informacje o duplikatach", False).ToString.Trim.ToUpper = "TAK"


                JK_OPT_Sesja = JK_OPT_Login.CreateSession
                Kontrahenci = CType(JK_OPT_Sesja.CreateObject("CDN.Kontrahenci", Nothing), CDNBase.ICollection)
                ' The session exists only to load the contractor collection and is then dropped.
                ' With JK_OPT_Sesja left as Nothing, the first row skips the save branch, and an
                ' empty or all-duplicate input saves nothing.
                JK_OPT_Sesja = Nothing

                ' Every non-empty foreign number is loaded once, before the loop. Documents saved
                ' during this run are not added, so the duplicate check only covers documents that
                ' were in the database when the import started.
                Dim Tabela_Faktur_temp_Sprawdzanie As DataTable = Tabela_Select("Trn_NumerObcy", "cdn.Tranag", " Trn_NumerObcy <> '' ", "Trn_NumerObcy", False, 0)

                Dim _Zapisywac_Jako_MPP As Boolean = False

                ' Used only in the progress text.
                Dim Wszystkie_Dokumenty As Integer = _Dokumenty_HA.Dokumenty_HA.Count
                For Each Dokument In _Dokumenty_HA.Dokumenty_HA
                    ' The counter is raised for every row, duplicates and continuation rows
                    ' included. Both the progress text and the demo limit therefore count rows,
                    ' not saved documents.
                    Liczba_Wygenerowanych_Dokumentow += 1
                    ' A row passes when the table is empty or no stored foreign number equals
                    ' NumerPelny. Single quotes are doubled so the DataTable filter stays valid
                    ' for numbers that contain an apostrophe.
                    If (Tabela_Faktur_temp_Sprawdzanie.Rows.Count = 0) OrElse ((Tabela_Faktur_temp_Sprawdzanie.Rows.Count > 0) And (Tabela_Faktur_temp_Sprawdzanie.Select(" Trn_NumerObcy = '" & Replace(Dokument.NumerPelny, "'", "''") & "'").Length = 0)) Then 'jeżeli numer sie zgadza to sie NIE dodaje dokument!
                        ' A new order number first saves the pending document and then opens a new
                        ' one. Consecutive rows with the same number skip this block and only add
                        ' positions below.
                        If Nr_Dokumentu_Temp <> Dokument.NumerPelny Then
                            If Not IsNothing(JK_OPT_Sesja) And CzyDodawacDokument = True Then
                                ' _Zapisywac_Jako_MPP still holds the MPP flag of the pending
                                ' document. It is overwritten with the new row's flag only after
                                ' the new document has been opened.
                                If _Zapisywac_Jako_MPP = True Then
                                    Faktura.SplitPay = 1
                                Else
                                    Faktura.SplitPay = 0
                                End If
                                Form_Status_Dodaj_Opis("Zapisuję dokument do bazy...", False, "", False, False)
                                Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.Zapisz_do_Optimy_24x24, "Zapisuję dokument do bazy...", False, False)
                                ' Lets the form repaint the status text while the loop keeps the
                                ' UI thread busy.
                                Application.DoEvents()

                                ' Bufor is 1 when buffering is configured and 0 otherwise.
                                Faktura.Bufor = IIf(CzyZapisacDoBufora, 1, 0)
                                'jeżeli import poprawny to zapis sesji
                                Zapis_Sesji()

                                ' Marks the pending document as written. Together with the Exit
                                ' For below, this keeps the save after the loop from writing it
                                ' again.
                                CzyDodawacDokument = False
                                Form_Status_Dodaj_Opis("#NZapisano dokument: " & Faktura.NumerPelny, False, "", False, False)
                                Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.ZAPISZ_OK, "Zapisano dokument: " & Faktura.NumerPelny, False, False)
                                Application.DoEvents()
                            End If
                            If Module_JK_Licencja._Czy_Wersja_Demo = True Then
                                ' Trace with three distinct new numbers: row 1 opens a document,
                                ' row 2 saves it and opens the second, and row 3 saves the second
                                ' and exits here. At most two documents are written, and fewer
                                ' when duplicate or continuation rows raise the counter.
                                If Liczba_Wygenerowanych_Dokumentow > 2 Then
                                    Form_Status_Dodaj_Opis("#CWersja DEMO zapisuje tylko 2 dokumenty!", False, "", False, False)
                                    Exit For
                                End If
                            End If
                            ' Clears the error flag for the document about to be opened.
                            CzyDodawacDokument = True
                            JK_Redukuj_Pamiec()
                            'jeżeli import poprawny to założenie nowego dokumentu
                            Nr_Dokumentu_Temp = Dokument.NumerPelny
                            ' Each document gets a fresh session, so the contractor and document
                            ' collections are re-created from it rather than reused.
                            JK_OPT_Sesja = JK_OPT_Login.CreateSession
                            Kontrahenci = CType(JK_OPT_Sesja.CreateObject("CDN.Kontrahenci", Nothing), CDNBase.ICollection)
                            Faktury = CType(JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag", Nothing), CDNHlmn.DokumentyHaMag)
                            ' The new document stays pending in the shared Faktura field until the
                            ' next new number or the end of the loop.
                            Faktura = CType(Faktury.AddNew(), CDNHlmn.IDokumentHaMag)

                            Form_Status_Dodaj_Opis("(" & Liczba_Wygenerowanych_Dokumentow & " z " & Wszystkie_Dokumenty & ") Zakładam dokument do zlecenia: " & Dokument.NumerPelny & "...", False, "", False, False)
                            Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.STOPY_16x16, "(" & Liczba_Wygenerowanych_Dokumentow & " z " & Wszystkie_Dokumenty & ") Zakładam dokument do zlecenia: " & vbNewLine & Dokument.NumerPelny, False, False)

                            ' Fixed kind and type codes are set for every generated document.
                            ' NumerObcy stores the order number, which is the value the duplicate
                            ' check compares on later imports.
                            Faktura.Rodzaj = 302000
                            Faktura.TypDokumentu = 302
                            Faktura.NumerObcy = Nr_Dokumentu_Temp

                            ' Takes the active document definition with the configured symbol and
                            ' gives it to the numerator, which then numbers the document under
                            ' that definition.
                            Dim Def_Dok As Object = JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Nieaktywna = 0 and DDf_Symbol='" & Replace(Symbol_Numeracji, "'", "''") & "'")
                            Dim Numerator As OP_KASBOLib.Numerator = Faktura.Numerator
                            Numerator.DefinicjaDokumentu = Def_Dok

                            ' Kept for the save step, where it sets SplitPay on this document.
                            _Zapisywac_Jako_MPP = Dokument.MPP

                            Faktura.DataSprzedazy = Dokument.Data_Operacji
                            Faktura.DataWys = Dokument.Data_Wystawienia


                            'Kontrahent płatnika
                            If Not (("" & Dokument.Platnik.Kod & "") = "") Then
                                'Wyszukiwanie kontrahenta płatnika
                                Try
                                    ' Finds the payer by exact code. If the lookup throws, the
                                    ' one-time contractor from settings is used instead, and the
                                    ' unmatched code goes into PodNazwa1 so the document still
                                    ' names the payer. An empty or Nothing code goes straight to
                                    ' the one-time contractor.
                                    KontrahentPlatnik = Kontrahenci.Item("Knt_Kod = '" & Replace(Dokument.Platnik.Kod, "'", "''") & "'")
                                    Faktura.Podmiot = KontrahentPlatnik
                                Catch BladWyszukaniaKontrahentaPlatnika As Exception
                                    Form_Status_Dodaj_Opis_Debug("#CBłąd! " & BladWyszukaniaKontrahentaPlatnika.Message, False, "", False)
                                    ' This fallback lookup is not wrapped in its own Try. If it
                                    ' throws as well, the outer Catch ends the whole import.
                                    KontrahentPlatnik = Kontrahenci.Item(" Knt_Kod = '" & Replace(Kod_Kontrahenta_jednorazowego, "'", "''") & "' ")
                                    Faktura.Podmiot = KontrahentPlatnik
                                    Faktura.PodNazwa1 = Dokument.Platnik.Kod
                                End Try
                            Else
                                'Wyszukiwanie kontrahenta płatnika
                                KontrahentPlatnik = Kontrahenci.Item(" Knt_Kod = '" & Replace(Kod_Kontrahenta_jednorazowego, "'", "''") & "' ")
                                Faktura.Podmiot = KontrahentPlatnik
                            End If

                            oo()

                            'Kontrahent odbiorcy
                            If Not (("" & Dokument.Odbiorca.Kod & "") = "") Then
                                'Wyszukiwanie kontrahenta odbiorcy
                                Try
                                    ' Same rule as for the payer: exact code first, then the
                                    ' one-time contractor, with the unmatched code kept in
                                    ' OdbNazwa1.
                                    KontrahentOdbiorca = Kontrahenci.Item("Knt_Kod = '" & Replace(Dokument.Odbiorca.Kod, "'", "''") & "'")
                                    Faktura.Odbiorca = KontrahentOdbiorca
                                Catch BladWyszukaniaKontrahentaOdbiorcy As Exception
                                    Form_Status_Dodaj_Opis_Debug("#CBłąd! " & BladWyszukaniaKontrahentaOdbiorcy.Message, False, "", False)
                                    KontrahentOdbiorca = Kontrahenci.Item(" Knt_Kod = '" & Replace(Kod_Kontrahenta_jednorazowego, "'", "''") & "' ")
                                    Faktura.Odbiorca = KontrahentOdbiorca
                                    Faktura.OdbNazwa1 = Dokument.Odbiorca.Kod
                                End Try
                            Else
                                'Wyszukiwanie kontrahenta odbiorcy
                                KontrahentOdbiorca = Kontrahenci.Item(" Knt_Kod = '" & Replace(Kod_Kontrahenta_jednorazowego, "'", "''") & "' ")
                                Faktura.Odbiorca = KontrahentOdbiorca
                            End If

                            ' When Export equals 10 and the recipient has no NIP country code, the
                            ' payer's code is copied into it.
                            If Faktura.Export = 10 And Faktura.OdbNipKraj = "" Then Faktura.OdbNipKraj = Faktura.PodNipKraj

                            Form_Status_Dodaj_Opis_Debug("#S     Wybrany odbiorca: [" & Faktura.Podmiot.Akronim & "] " & Faktura.Podmiot.Nazwa1, False, "", False)


                            'Zakładam walutę dokumentu (o ile inna niż PLN)
                            If Not (IsNothing(Dokument.Waluta)) AndAlso ((Dokument.Waluta.Trim <> "PLN") And (Dokument.Waluta.Trim <> "")) Then

                                ' The currency is set only when Waluta is not Nothing, not blank
                                ' and not PLN; otherwise Faktura.Waluta is left untouched. The
                                ' lookup matches the symbol among currencies with
                                ' WNa_Nieaktualizowana = 0.
                                Faktura.Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Nieaktualizowana = 0 and WNa_Symbol='" & Replace(Dokument.Waluta.Trim, "'", "''") & "'")
                            End If
                            Faktura.TypNB = Dokument.Typ_NB

                            ' Concatenating with empty strings turns a Nothing description into an
                            ' empty string before ToUpper is called.
                            Faktura.Uwagi = ("" & Dokument.Opis & "").ToUpper.Trim

                            ' Header data and attributes come only from the first row of each
                            ' group. Continuation rows contribute positions only.
                            JK_OPT_Dodaj_Atrybuty_Do_Obiektu_HA(Faktura, JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu.Dokument, CzyWieleAtrybutow, Dokument.Atrybuty, Form1, False)
                        End If

                        ' Runs for every row of the group, so a later Proforma row can still
                        ' change Export on the shared document.
                        If Dokument.RodzajTransakcji = JK_Bibliotekax_4.JK_Struktury.RodzajTransakcji_Enum.Proforma Then Faktura.Export = Dokument.RodzajTransakcji
                        ' Adds this row's positions to the pending document. A False result blocks
                        ' saving the whole document, because the flag is reset only when the next
                        ' document is opened.
                        Dim _Czy_sa_pozycje_poprawnie_przygotowane As Boolean = JK_OPT_Dodaj_Pozycje_HA(JK_OPT_Sesja, Faktura, Dokument.Pozycje.ToArray, Form1, False, False)
                        If Not _Czy_sa_pozycje_poprawnie_przygotowane Then CzyDodawacDokument = False
                    Else

                        ' A duplicate opens no document and leaves the pending one to be saved
                        ' when the next order number arrives or after the loop.
                        If Czy_pokazywac_duplikat = True Then
                            ' Duplicates are reported only when the setting reads TAK; otherwise
                            ' they are skipped without a message.
                            Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.Uwaga_24x24, "Pomijam dokument (duplikacja): " & Dokument.NumerPelny, False, False)
                            Form_Status_Dodaj_Opis("#PPomijam dokument (duplikacja): " & Dokument.NumerPelny, False, "", False, False)
                        End If
                    End If
                Next
                'zapis ostatniego dokumentu
                If Not IsNothing(JK_OPT_Sesja) And CzyDodawacDokument = True Then

                    ' Saves the last pending document the same way as inside the loop, using that
                    ' document's MPP flag and the buffer setting.
                    Form_Status_Dodaj_Opis_Debug("Zapisuję dokument do bazy...", False, "", False)
                    Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.Zapisz_do_Optimy_24x24, "Zapisuję dokument do bazy...", False, False)
                    Faktura.SplitPay = IIf(_Zapisywac_Jako_MPP, 1, 0)
                    Faktura.Bufor = IIf(CzyZapisacDoBufora, 1, 0)
                    'jeżeli import poprawny to zapis sesji
                    Zapis_Sesji()
                    Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.ZAPISZ_OK, "Zapisano dokument: " & Faktura.NumerPelny, False, False)
                    Form_Status_Dodaj_Opis("#NZapisano dokument: " & Faktura.NumerPelny, False, "", False, False)
                End If

                Form_Status_Dodaj_Opis("#ZKoniec importu.", False, "", False, False)
                Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.META_ZIELONA_32x32, "Koniec importu.", False, False)
                ' On the success path this is the only logout, because the Return below leaves
                ' before the final one.
                Try : Wylogowanie(Nothing, False) : Catch : End Try
                _Return_Poprawnie_Wykonana_Funkcja = True
                Return _Return_Poprawnie_Wykonana_Funkcja

            Else
                ' Reached when login failed. The return value stays False.
                Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.META_CZERWONA_32x32, "Koniec importu (z błędami).", False, False)
            End If
        Catch Bledny_Import As Exception
            ' An exception not caught by the contractor lookups or Zapis_Sesji ends the import
            ' here. The pending document is not saved, and the return value stays False.
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd!", Bledny_Import, JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Blad)
        End Try
        ' Reached only after a failed login or an exception. Any logout error is ignored.
        Try : Wylogowanie(Nothing, False) : Catch : End Try
        Return _Return_Poprawnie_Wykonana_Funkcja

    End Function
End Module
