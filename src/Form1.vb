' Imports an Excel sheet of sales rows into a shared list of single-position documents, then
' passes the form to a document generator on request. The constructor registers configurable
' parameters and sets up the connection, ending the program when Tag is left False. The Load
' button picks a file, decodes every qualifying row and stores the documents in the shared field
' GenerujDokumenty._Dokumenty_HA. The Save button is enabled only after a successful load and
' calls GenerujDokumenty.Generuj_Dokumenty. That shared field is cleared at the start of each
' decode and set to Nothing when decoding fails, and columns whose names begin with a configured
' prefix become document attributes.
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Funkcje_Plikow
Imports JK_Bibliotekax_4.Module_JK_Ustawienia
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4

Public Class Form1

    Public __czas As Long
    ''' <summary>
    ''' True until Form1_Load finishes, marking the window as still loading.
    ''' </summary>
    Public _load As Boolean = True

    Public JK_Progres As New JK_Progress

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo
        TSL_Status.Text = ""
        Me._load = False


    End Sub
    ''' <summary>
    ''' Registers the extra settings of the "Arkusz danych" group with their defaults and, where
    ''' given, allowed values. The decode step reads the sheet name, attribute prefix and
    ''' description flag back by these same text keys, so a key renamed here must be renamed there
    ''' too.
    ''' </summary>
    Sub New()

        ' To wywołanie jest wymagane przez Projektanta.
        InitializeComponent()

        ' Dodaj wszelkie instrukcje inicjujące po wywołaniu funkcji InitializeComponent().
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Nazwa arkusza do importu", "Raport", "Arkusz danych", Nothing, Nothing)
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Przedrostek atrybutów dokumentu", "Atrybut dokumentu", "Arkusz danych", Nothing, Nothing)
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Dopisuj atrybuty dokumentu również do Opisu dokumentu <Tak/Nie>", "Nie", "Arkusz danych", New String() {"Tak", "Nie"}, Nothing)
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Czy zapisywać dokumenty do Bufora <Tak/Nie>", "Tak", "Arkusz danych", New String() {"Tak", "Nie"}, Nothing)
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Kod kontrahenta jednorazowego", "!NIEOKREŚLONY!", "Arkusz danych", Nothing, Nothing)
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Zakładaj wiele atrybutów dokumentu jeżeli wartość jest dłuższa niż 1024 znaków <Tak/Nie>", "Tak", "Arkusz danych", New String() {"Tak", "Nie"}, Nothing)
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Symbol dokumentu FS", "FA", "Arkusz danych", Nothing, Nothing)
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Czy pokazywać informacje o duplikatach", "Tak", "Arkusz danych", New String() {"Tak", "Nie"}, Nothing)


        _Bledy_Do_Statusu = True
        _Bledy_Do_Komunikatu = False
        Module_JK_Tabele.Ustal_Connection(Me, "KB;KP", True)
        ' Tag is read after connection setup; when it is False the End statement stops the whole
        ' program before the form is shown.
        If Me.Tag = False Then End

    End Sub
    ''' <summary>
    ''' Clears earlier status entries, then enables saving only if the file decoded successfully, so
    ''' Save cannot run on a missing or failed import.
    ''' </summary>
    Private Sub Button_Wczytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj.Click
        Form_Status_Kasuj_Poprzedne_Statusy()
        If Wczytaj_plik_XLS_Evbeto() = True Then
            Button_Zapisz.Enabled = True
        Else
            Button_Zapisz.Enabled = False
        End If
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Disables GroupBox3 and clears JK_OPT_Sesja before generating, and restores the controls on
    ''' both success and failure. Save is disabled at the end either way, so each successful load
    ''' allows one generation run and another run needs a new load.
    ''' </summary>
    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Try
            Me.GroupBox3.Enabled = False
            JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Sesja = Nothing
            Module_JK_Funkcje.JK_Powiedz(True)
            GenerujDokumenty.Generuj_Dokumenty(Me)
            Module_JK_Funkcje.JK_Powiedz(False)
            Me.GroupBox3.Enabled = True
        Catch ex As Exception
            Module_JK_Funkcje.JK_Powiedz(False)
            Me.GroupBox3.Enabled = True
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd!", ex)
        End Try

        Me.Button_Zapisz.Enabled = False
    End Sub

    ''' <summary>
    ''' Cancellation is detected through FileName rather than the dialog result: FileName is preset
    ''' to the pattern "*.xls", and an unchanged value after the dialog counts as no file chosen.
    ''' </summary>
    Private Function Wczytaj_plik_XLS_Evbeto() As Boolean
        Me.OpenFileDialog1.Filter = "Plik XLS|*.xls|Plik XLSX|*.xlsx"
        Me.OpenFileDialog1.FileName = "*.xls"

        Me.OpenFileDialog1.ShowDialog()
        Me.Refresh()
        If Me.OpenFileDialog1.FileName <> "*.xls" Then
            Return Wczytaj_plik_XLS_Evbeto_dekoduj_dane(Me.OpenFileDialog1.FileName)
        Else
            JK_Wait_Module.JK_Wait_Ukryj()
            Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.Resources.Uwaga_24x24, "Nie wybrano pliku do wczytania!", False, False)
            Return False
        End If

    End Function
    ''' <summary>
    ''' Reads the same sheet twice: the first table is used only for its column names, to find
    ''' attribute columns, and the second supplies the data rows. Every row whose Dokument cell is
    ''' non-blank and not "0" becomes one document holding one position of quantity 1; other rows
    ''' are skipped. Returns True with the documents left in GenerujDokumenty._Dokumenty_HA, or
    ''' False with that field set to Nothing.
    ''' </summary>
    Private Function Wczytaj_plik_XLS_Evbeto_dekoduj_dane(ByVal Plik As String) As Boolean
        Module_Form_Status.Form_Status_Dodaj_Opis("Odczyt pliku: " & Plik & " ...", False, "", False, False)
        Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.Resources.STOPY_16x16, "Odczyt pliku...", False, False)
        Application.DoEvents()

        Try

            Dim _Arkusz_Importu As String = ""
            _Arkusz_Importu = JK_Rejestry.Rejestr_Odczytaj("Nazwa arkusza do importu", False).ToString.Trim
            Dim _Przedrostek_Atr_Dok As String = ""
            ' The prefix is upper-cased so the column match below ignores case, since the column
            ' name is upper-cased there too.
            _Przedrostek_Atr_Dok = JK_Rejestry.Rejestr_Odczytaj("Przedrostek atrybutów dokumentu", False).ToString.Trim.ToUpper
            Dim _Atr_dop_do_Opisu As Boolean = JK_Rejestry.Rejestr_Odczytaj("Dopisuj atrybuty dokumentu również do Opisu dokumentu <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK"


            Dim _Wspolne As DataTable = JK_Plik_XLS_to_DataTable(Plik, _Arkusz_Importu, _Encoding_Enum.UTF8, True, 0, True, -1, "", "")
            Dim _Wspolne_Nazwy_Atrybutow As New Dictionary(Of String, String)
            For Each _Kol_Wsp As DataColumn In _Wspolne.Columns
                ' A column matches when its first Len(prefix) characters, upper-cased, equal the
                ' prefix. The map keeps the original column name as key and the rest of the name,
                ' trimmed and upper-cased, as the attribute code, so with prefix "Atrybut
                ' dokumentu" the column "Atrybut dokumentu Projekt" maps to "PROJEKT". An empty
                ' prefix matches every column, because Mid with length 0 returns an empty string.
                If Mid(_Kol_Wsp.ColumnName.ToUpper, 1, Len(_Przedrostek_Atr_Dok)) = _Przedrostek_Atr_Dok Then
                    _Wspolne_Nazwy_Atrybutow.Add(_Kol_Wsp.ColumnName, _
                                                 Mid(_Kol_Wsp.ColumnName, _
                                                     Len(_Przedrostek_Atr_Dok) + 1).Trim.ToUpper)

                End If
            Next
            Dim _Dane_XLS As DataTable = JK_Plik_XLS_to_DataTable(Plik, _Arkusz_Importu, _Encoding_Enum.UTF8, True, 0, False, -1, "", "")

            Me.TSL_Status_Ustaw_Ikone(My.Resources.Resources.STOPY_16x16, False, False)
            ' A sheet without data rows is reported as having no data.
            If _Wspolne.Columns.Count > 0 AndAlso _Dane_XLS.Rows.Count > 0 Then
                Me.TSL_Status_Ustaw_Ikone(My.Resources.Resources.STOPY_16x16, False, False)
                ' Clearing the shared field first keeps documents from an earlier import out of
                ' this one.
                GenerujDokumenty._Dokumenty_HA = Nothing
                Dim _Dokument_HA As New Dokument_HA_Class
                Me.TSL_Status_Ustaw_Ikone(My.Resources.Resources.STOPY_16x16, False, False)
                Dim _Pozycja_HA As New Dokument_HA_Class.Pozycja_HA
                For Each _WIERSZ As DataRow In _Dane_XLS.Rows
                    Me.TSL_Status_Ustaw_Ikone(My.Resources.Resources.STOPY_16x16, False, False)
                    If IsNothing(_WIERSZ("Dokument")) = False AndAlso _
                    IsDBNull(_WIERSZ("Dokument")) = False AndAlso _
                    (_WIERSZ("Dokument") & "").ToString.Trim <> "" AndAlso _
                    (_WIERSZ("Dokument") & "").ToString.Trim <> "0" Then

                        ' Resetting to Nothing clears every field left from the previous row
                        ' before this row's values are set.
                        _Dokument_HA = Nothing
                        _Dokument_HA.NumerPelny = _WIERSZ("Dokument")
                        _Dokument_HA.Data_Dokumentu = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(_WIERSZ("Data wystawienia"), "")
                        _Dokument_HA.Data_Operacji = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(_WIERSZ("Data sprzedaży"), "")
                        ' The issue date is the same parsed "Data wystawienia" value as the
                        ' document date.
                        _Dokument_HA.Data_Wystawienia = _Dokument_HA.Data_Dokumentu
                        _Dokument_HA.Waluta = ""
                        _Dokument_HA.MPP = (_WIERSZ("MPP") & "").ToString.Trim.ToUpper = "TAK"
                        ' A blank payment-term cell leaves Termin at its reset value.
                        If (_WIERSZ("termin płatności") & "").ToString.Trim <> "" Then
                            _Dokument_HA.Termin = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Data_Parse(_WIERSZ("termin płatności"), "")
                        End If


                        For Each _Atr_dok As KeyValuePair(Of String, String) In _Wspolne_Nazwy_Atrybutow
                            ' Only prefixed columns with a non-blank value in this row become
                            ' attributes, so an empty cell adds neither an attribute nor a
                            ' description line.
                            If _Atr_dok.Key.Trim <> "" And (_WIERSZ(_Atr_dok.Key.Trim) & "").ToString.Trim <> "" Then
                                Dodaj_Atr_Dok(_Dokument_HA, _Atr_dok.Value, _WIERSZ(_Atr_dok.Key.Trim), _Atr_dop_do_Opisu)

                            End If
                        Next
                        _Dokument_HA.Platnik.Kod = _WIERSZ("KOD Kontrahent optima")
                        ' "odwrócony" in the VAT column marks the whole document as reverse
                        ' charge; the same text also sets the position's rate to 0 with flag NP
                        ' below.
                        If (_WIERSZ("stawka VAT") & "").ToString.ToUpper = "odwrócony".ToUpper Then
                            _Dokument_HA.RodzajTransakcji = JK_Bibliotekax_4.JK_Struktury.RodzajTransakcji_Enum.Odwrocony
                        End If
                        ' A blank or "0" recipient code falls back to the payer, so payer K001
                        ' with Kod Odbiorcy "0" gives recipient K001.
                        If (_WIERSZ("Kod Odbiorcy") & "").ToString.Trim <> "" And
                           (_WIERSZ("Kod Odbiorcy") & "").ToString.Trim <> "0" Then
                            _Dokument_HA.Odbiorca.Kod = _WIERSZ("Kod Odbiorcy")
                        Else
                            _Dokument_HA.Odbiorca.Kod = _Dokument_HA.Platnik.Kod
                        End If


                        'Dodaj Pozycje
                        _Pozycja_HA = Nothing
                        _Pozycja_HA.Inicjuj_Wartosci()
                        _Pozycja_HA.KodTowaru = (_WIERSZ("towar") & "").ToString.Trim
                        _Pozycja_HA.Nazwa = (_WIERSZ("nazwa") & "").ToString.Trim
                        _Pozycja_HA.Opis = (_WIERSZ("opis") & "").ToString.Trim
                        ' Only the text NETTO, trimmed and in any case, selects net pricing; a
                        ' blank or any other value gives Brutto.
                        _Dokument_HA.Typ_NB = IIf((_WIERSZ("Faktura liczona od") & "").ToString.Trim.ToUpper = "NETTO",
                                                  JK_Bibliotekax_4.JK_Struktury.Dokument_Typ_NB_Enum.Netto,
                                                  JK_Bibliotekax_4.JK_Struktury.Dokument_Typ_NB_Enum.Brutto)
                        ' Waluta was set blank above, so the price goes to CenaT. The dot becomes
                        ' a comma before CDbl, which parses with the current culture, so "123.45"
                        ' reads as 123.45 where that culture uses a comma decimal separator.
                        If _Dokument_HA.Waluta = "" OrElse _Dokument_HA.Waluta.Trim.ToUpper = "PLN" Then
                            _Pozycja_HA.CenaT = CDbl(_WIERSZ("Cena").ToString.Replace(".", ","))
                        Else
                            _Pozycja_HA.CenaWWD = CDbl(_WIERSZ("Cena").ToString.Replace(".", ","))
                        End If
                        _Pozycja_HA.Ilosc = 1

                        ' The VAT text is upper-cased but not trimmed: "np." and "odwrócony" give
                        ' rate 0 with flag NP, "zw." gives 0 with flag ZW, and any other text such
                        ' as "23" is assigned as the rate after its dot becomes a comma.
                        Select Case (_WIERSZ("stawka VAT") & "").ToString.ToUpper
                            Case "np.".ToUpper, "odwrócony".ToUpper
                                _Pozycja_HA.StawkaVAT = 0
                                _Pozycja_HA.StawkaVAT_FLAGA = StawkaVAT_Flaga_Enum.NP
                            Case "zw.".ToUpper
                                _Pozycja_HA.StawkaVAT = 0
                                _Pozycja_HA.StawkaVAT_FLAGA = StawkaVAT_Flaga_Enum.ZW
                            Case Else
                                _Pozycja_HA.StawkaVAT = _WIERSZ("stawka VAT").Replace(".", ",")
                                _Pozycja_HA.StawkaVAT_FLAGA = StawkaVAT_Flaga_Enum.Normalna
                        End Select

                        _Dokument_HA.DodajPozycje(_Pozycja_HA)
                        Application.DoEvents()


                        'Zakończ tworzenie dokumentu
                        GenerujDokumenty._Dokumenty_HA.AddNew(_Dokument_HA)
                    End If
                Next


                JK_Wait_Module.JK_Wait_Ukryj()
                Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.Resources.META_ZIELONA_32x32, "Odczytano plik.", False, False)
                Module_Form_Status.Form_Status_Dodaj_Opis("#ZOdczytano plik.", False, "", False, False)
                Return True

            Else
                JK_Wait_Module.JK_Wait_Ukryj()
                Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.Resources.META_CZERWONA_32x32, "Brak danych w pliku!", False, False)
                Module_Form_Status.Form_Status_Dodaj_Opis("Brak danych w pliku!", False, "", False, False)
                GenerujDokumenty._Dokumenty_HA = Nothing
                Return False
            End If

        Catch ex As Exception
            JK_Wait_Module.JK_Wait_Ukryj()
            Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.Resources.META_CZERWONA_32x32, "Odczyt pliku z błędami!", False, False)
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd dekodowania danych pliku", ex)
            GenerujDokumenty._Dokumenty_HA = Nothing : Return False

        End Try

    End Function


    ''' <summary>
    ''' Optionally appends a "CODE:value" line to the document description, then adds a Dok_Fiskalny
    ''' attribute with the code upper-cased; code PROJEKT with value X1 adds the line "PROJEKT:X1".
    ''' ByRef makes both changes land in the caller's variable.
    ''' </summary>
    Private Sub Dodaj_Atr_Dok(ByRef _Dokument_HA As Dokument_HA_Class, _
                              ByVal _Atr_Kod As String, ByVal _Atr_Wart As String, Optional ByVal ATR_do_Opisu As Boolean = False)
        With _Dokument_HA
            If ATR_do_Opisu = True Then
                _Dokument_HA.Opis &= _Atr_Kod & ":" & _Atr_Wart & vbNewLine
            End If


            .Atrybuty_AddNew(New Atrybuty_Class.Atrybut With {.Typ = Atrybuty_Class.Atrybut_Typ.Dok_Fiskalny, _
                                                               .Kod = _Atr_Kod.ToUpper, _
                                                               .Wartosc = _Atr_Wart})


        End With

    End Sub
    ''' <summary>
    ''' Works like Dodaj_Atr_Dok for a single position, appending to the position's description and
    ''' adding the attribute through its Atrybuty collection.
    ''' </summary>
    Private Sub Dodaj_Atr_Poz(ByRef _Pozycja_HA As Dokument_HA_Class.Pozycja_HA, _
                              ByVal _Atr_Kod As String, ByVal _Atr_Wart As String, Optional ByVal ATR_do_Opisu As Boolean = False)
        With _Pozycja_HA
            If ATR_do_Opisu = True Then
                _Pozycja_HA.Opis &= _Atr_Kod & ":" & _Atr_Wart & vbNewLine
            End If


            .Atrybuty.DodajAtrybut(New Atrybuty_Class.Atrybut With {.Typ = Atrybuty_Class.Atrybut_Typ.Dok_Fiskalny, _
                                                                     .Kod = _Atr_Kod.ToUpper, _
                                                                     .Wartosc = _Atr_Wart})


        End With

    End Sub
    ''' <summary>
    ''' Hides the window from the taskbar while minimized, leaving the tray icon as the way back.
    ''' </summary>
    Private Sub Form1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        If Me.WindowState = FormWindowState.Minimized Then
            Me.ShowInTaskbar = False
        Else
            Me.ShowInTaskbar = True

        End If
    End Sub

    ''' <summary>
    ''' Restoring the Normal state raises SizeChanged again, which puts the window back in the
    ''' taskbar.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub Button_Eksportuj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

End Class
