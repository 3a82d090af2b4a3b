' Stand-in for the Optima ERP object API (not the real program): login, session, collections and saving documents.
Namespace CDNBase

    Public Class ApplicationClass
        ''' <summary>
        ''' Unlike Optima, whose login takes an operator, a password and a company name, this stub
        ''' takes a connection string and only checks that a connection to it opens.
        ''' </summary>
        Public Function LogIn(Polaczenie As String) As Login
            Using Pol As New NpgsqlConnection(Polaczenie)
                Pol.Open()
            End Using
            Return New Login(Polaczenie)
        End Function
    End Class

    Public Class Login
        Friend ReadOnly Polaczenie As String
        Private Wylogowany As Boolean

        Friend Sub New(Polaczenie As String)
            Me.Polaczenie = Polaczenie
        End Sub

        Public Function CreateSession() As Session
            If Wylogowany Then Throw New InvalidOperationException("Login został wylogowany.")
            Return New Session(Polaczenie)
        End Function

        Public Sub LogOut()
            Wylogowany = True
        End Sub
    End Class

    Public Class Session
        Private ReadOnly Polaczenie As String
        Friend ReadOnly Nowe As New List(Of CDNHlmn.DokumentHaMag)

        Friend Sub New(Polaczenie As String)
            Me.Polaczenie = Polaczenie
        End Sub

        Public Function CreateObject(ProgId As String, Optional Parametr As Object = Nothing) As Object
            Select Case ProgId
                Case "CDN.Kontrahenci"
                    Return New Tabela(Polaczenie, "Kontrahenci", Function(r) New CDNHeal.Kontrahent(r))
                Case "CDN.DefinicjeDokumentow"
                    Return New Tabela(Polaczenie, "DokDefinicje", Function(r) New DefinicjaDokumentu With {.ID = r("DDf_DDfId"), .Symbol = r("DDf_Symbol")})
                Case "CDN.Towary"
                    Return New CDNTwrb1.Towary(Polaczenie)
                Case "CDN.DefAtrybuty"
                    Return New Tabela(Polaczenie, "DefAtrybuty", Function(r) New DefAtrybut With {.ID = r("DeA_DeAId"), .Kod = r("DeA_Kod")})
                Case "CDN.DokumentyHaMag"
                    Return New CDNHlmn.DokumentyHaMag(Me)
                Case Else
                    Throw New ArgumentException("Nieznany obiekt: " & ProgId)
            End Select
        End Function

        ''' <summary>
        ''' This Save writes only the documents added through DokumentyHaMag.AddNew in this session,
        ''' numbering each as symbol/next number/year in one transaction, and leaves changes to
        ''' other objects of the session unsaved; in Optima, Save stores every object that the
        ''' session changed.
        ''' </summary>
        Public Sub Save()
            Dim Numery As New List(Of String)
            Using Pol As New NpgsqlConnection(Polaczenie)
                Pol.Open()
                Using Tr = Pol.BeginTransaction()
                    For Each D In Nowe
                        Dim Def As DefinicjaDokumentu = D.Numerator.DefinicjaDokumentu
                        If Def Is Nothing Then Throw New InvalidOperationException("Dokument nie ma definicji dokumentu (Numerator.DefinicjaDokumentu).")
                        Dim Rok = D.DataWys.Year
                        Dim Nr As Integer = Polecenie(Pol, Tr, "SELECT COALESCE(MAX(TrN_NumerNr), 0) + 1 FROM cdn.TraNag WHERE TrN_DDfId = $1 AND EXTRACT(YEAR FROM TrN_DataWys) = $2", Def.ID, Rok).ExecuteScalar()
                        Dim Numer = Def.Symbol & "/" & Nr & "/" & Rok
                        Dim Id As Integer = Polecenie(Pol, Tr, "INSERT INTO cdn.TraNag (TrN_DDfId, TrN_NumerNr, TrN_NumerPelny, TrN_NumerObcy, TrN_Rodzaj, TrN_TypDokumentu, TrN_DataWys, TrN_DataSprzedazy, " &
                            "TrN_PodId, TrN_PodNazwa1, TrN_PodNipKraj, TrN_OdbId, TrN_OdbNazwa1, TrN_OdbNipKraj, TrN_Export, TrN_TypNB, TrN_SplitPay, TrN_Bufor, TrN_Uwagi) " &
                            "VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9, $10, $11, $12, $13, $14, $15, $16, $17, $18, $19) RETURNING TrN_TrNId",
                            Def.ID, Nr, Numer, D.NumerObcy, D.Rodzaj, D.TypDokumentu, D.DataWys, D.DataSprzedazy,
                            D.Podmiot?.ID, D.PodNazwa1, D.PodNipKraj, D.Odbiorca?.ID, D.OdbNazwa1, D.OdbNipKraj, D.Export, D.TypNB, D.SplitPay, D.Bufor, D.Uwagi).ExecuteScalar()
                        For i = 0 To D.Elementy.Count - 1
                            Dim E = D.Elementy(i)
                            Polecenie(Pol, Tr, "INSERT INTO cdn.TraElem (TrE_TrNId, TrE_Lp, TrE_TwrId, TrE_TwrKod, TrE_TwrNazwa, TrE_Opis, TrE_Ilosc, TrE_Cena, TrE_Stawka, TrE_Flaga) " &
                                "VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9, $10)",
                                Id, i + 1, E.Towar?.ID, E.Towar?.Kod, E.TowarNazwa, E.Opis, E.Ilosc, E.Cena, E.Stawka, E.Flaga).ExecuteNonQuery()
                        Next
                        For Each A In D.Atrybuty
                            Dim Dea As DefAtrybut = A.DefAtrybut
                            Polecenie(Pol, Tr, "INSERT INTO cdn.DokAtrybuty (DAt_TrNId, DAt_DeAId, DAt_Kod, DAt_WartoscTxt) VALUES ($1, $2, $3, $4)",
                                Id, Dea?.ID, Dea?.Kod, A.Wartosc).ExecuteNonQuery()
                        Next
                        Numery.Add(Numer)
                    Next
                    Tr.Commit()
                End Using
            End Using
            For i = 0 To Numery.Count - 1
                Nowe(i).NumerPelny = Numery(i)
            Next
            Nowe.Clear()
        End Sub

        Private Shared Function Polecenie(Pol As NpgsqlConnection, Tr As NpgsqlTransaction, Sql As String, ParamArray Wartosci() As Object) As NpgsqlCommand
            Dim Cmd As New NpgsqlCommand(Sql, Pol, Tr)
            For Each W In Wartosci
                Cmd.Parameters.Add(New NpgsqlParameter With {.Value = If(W, DBNull.Value)})
            Next
            Return Cmd
        End Function
    End Class

    Public Interface ICollection
        Function Item(Filtr As String, ParamArray Parametry() As Object) As Object
    End Interface

    Public Class Tabela
        Implements ICollection
        Private ReadOnly Polaczenie As String, NazwaTabeli As String
        Private ReadOnly Fabryka As Func(Of DataRow, Object)

        Public Sub New(Polaczenie As String, NazwaTabeli As String, Fabryka As Func(Of DataRow, Object))
            Me.Polaczenie = Polaczenie : Me.NazwaTabeli = NazwaTabeli : Me.Fabryka = Fabryka
        End Sub

        Public Function Item(Filtr As String, ParamArray Parametry() As Object) As Object Implements ICollection.Item
            Dim Wynik As New DataTable()
            Using Pol As New NpgsqlConnection(Polaczenie)
                Pol.Open()
                Using Cmd As New NpgsqlCommand("SELECT * FROM cdn." & NazwaTabeli & " WHERE " & Filtr & " LIMIT 1", Pol)
                    For Each P In Parametry
                        Cmd.Parameters.Add(New NpgsqlParameter With {.Value = P})
                    Next
                    Using Czytnik = Cmd.ExecuteReader()
                        Wynik.Load(Czytnik)
                    End Using
                End Using
            End Using
            If Wynik.Rows.Count = 0 Then Throw New Exception("Brak rekordu w tabeli cdn." & NazwaTabeli & " dla warunku: " & Filtr)
            Return Fabryka(Wynik.Rows(0))
        End Function
    End Class

    Public Class Lista(Of T As New)
        Inherits List(Of T)

        Public Function AddNew() As T
            Dim Nowy As New T()
            Add(Nowy)
            Return Nowy
        End Function
    End Class

    Public Class DefinicjaDokumentu
        Public Property ID As Integer
        Public Property Symbol As String
    End Class

    Public Class DefAtrybut
        Public Property ID As Integer
        Public Property Kod As String
    End Class

End Namespace
