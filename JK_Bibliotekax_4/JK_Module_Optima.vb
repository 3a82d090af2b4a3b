''' <summary>Logging in to Optima and adding attributes and lines to its documents. The flags that the callers pass last are not used.</summary>
Public Module JK_Module_Optima
    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.Session

    Public Enum JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu
        Dokument
    End Enum

    ''' <summary>Logs in to the database Baza (Nothing: the program's setting); False, with the error logged, when that fails.</summary>
    Public Function JK_CDN_Logowanie_OPT(Moduly As String, Baza As String, Aplikacja As CDNBase.ApplicationClass,
                                         ByRef Login As CDNBase.Login, ParamArray Opcje() As Object) As Boolean
        Try
            Login = Aplikacja.LogIn(If(Baza, Polaczenie_Optima))
            Return True
        Catch ex As Exception
            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd logowania do Optimy", ex)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie(ParamArray Opcje() As Object)
        JK_OPT_Sesja = Nothing
        If JK_OPT_Login IsNot Nothing Then JK_OPT_Login.LogOut()
        JK_OPT_Login = Nothing
    End Sub

    ''' <summary>Lets the window handle pending events between the steps of a document.</summary>
    Public Sub oo()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds each attribute by its code to the document of the open session. A value longer than
    ''' 1024 characters becomes several attributes with Wiele, else it is cut; an unknown code is
    ''' logged and skipped.
    ''' </summary>
    Public Sub JK_OPT_Dodaj_Atrybuty_Do_Obiektu_HA(Obiekt As CDNHlmn.IDokumentHaMag, Typ As JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu,
                                                   Wiele As Boolean, Atrybuty As Atrybuty_Class, ParamArray Opcje() As Object)
        If Atrybuty.Lista Is Nothing Then Return
        Dim Definicje As CDNBase.ICollection = JK_OPT_Sesja.CreateObject("CDN.DefAtrybuty")
        For Each Atrybut In Atrybuty.Lista
            Try
                Dim Definicja As Object = Definicje.Item("DeA_Kod = $1", Atrybut.Kod)
                Dim Wartosc As String = Atrybut.Wartosc & ""
                Do
                    Dim Nowy As CDNHlmn.DokAtrybut = Obiekt.Atrybuty.AddNew()
                    Nowy.DefAtrybut = Definicja
                    Nowy.Wartosc = Left(Wartosc, 1024)
                    Wartosc = Mid(Wartosc, 1025)
                Loop While Wiele AndAlso Wartosc <> ""
            Catch ex As Exception
                _Bledy_Obsluga_Komunikatow_Catch("#CBłąd atrybutu " & Atrybut.Kod, ex)
            End Try
        Next
    End Sub

    ''' <summary>Adds the lines to the document's Elementy; False, with the error logged, when a product is not found.</summary>
    Public Function JK_OPT_Dodaj_Pozycje_HA(Sesja As CDNBase.Session, Dokument As CDNHlmn.IDokumentHaMag,
                                            Pozycje As Dokument_HA_Class.Pozycja_HA(), ParamArray Opcje() As Object) As Boolean
        Dim Towary As CDNBase.ICollection = Sesja.CreateObject("CDN.Towary")
        For Each Pozycja In Pozycje
            Try
                Dim Towar As CDNTwrb1.Towar = Towary.Item("Twr_Kod = $1", Pozycja.KodTowaru)
                With CType(Dokument.Elementy.AddNew(), CDNHlmn.ElementHaMag)
                    .Towar = Towar
                    .TowarNazwa = Pozycja.Nazwa
                    .Opis = Pozycja.Opis
                    .Ilosc = Pozycja.Ilosc
                    .Cena = If(Pozycja.CenaWWD <> 0, Pozycja.CenaWWD, Pozycja.CenaT)
                    .Stawka = Pozycja.StawkaVAT
                    .Flaga = Pozycja.StawkaVAT_FLAGA
                End With
            Catch ex As Exception
                _Bledy_Obsluga_Komunikatow_Catch("#CBłąd pozycji " & Pozycja.KodTowaru, ex)
                Return False
            End Try
        Next
        Return True
    End Function
End Module
