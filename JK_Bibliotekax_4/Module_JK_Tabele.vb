''' <summary>The Optima database: the connection string of the program's setting "Optima" (App.config).</summary>
Public Module Module_JK_Tabele
    Public Polaczenie_Optima As String = Configuration.ConfigurationManager.ConnectionStrings("Optima")?.ConnectionString

    ''' <summary>
    ''' Opens the connection to check it: Forma.Tag becomes True, else False, and with
    ''' Pokaz_Komunikat a message says why. Moduly is not used.
    ''' </summary>
    Public Sub Ustal_Connection(Forma As Form, Moduly As String, Pokaz_Komunikat As Boolean)
        Try
            Using Polaczenie As New Npgsql.NpgsqlConnection(Polaczenie_Optima)
                Polaczenie.Open()
            End Using
            Forma.Tag = True
        Catch ex As Exception
            Forma.Tag = False
            If Pokaz_Komunikat Then MessageBox.Show("Brak połączenia z bazą Optimy: " & ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Runs SELECT Kolumny FROM Tabela WHERE Warunek ORDER BY Sortuj (the clauses that are given). The flags are not used.</summary>
    Public Function Tabela_Select(Kolumny As String, Tabela As String, Warunek As String, Sortuj As String, ParamArray Opcje() As Object) As DataTable
        Dim Zapytanie As String = "SELECT " & Kolumny & " FROM " & Tabela & If(Warunek.Trim <> "", " WHERE " & Warunek, "") & If(Sortuj.Trim <> "", " ORDER BY " & Sortuj, "")
        Dim Wynik As New DataTable
        Using Adapter As New Npgsql.NpgsqlDataAdapter(Zapytanie, Polaczenie_Optima)
            Adapter.Fill(Wynik)
        End Using
        Return Wynik
    End Function
End Module
