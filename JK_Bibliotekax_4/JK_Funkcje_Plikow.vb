Public Module JK_Funkcje_Plikow

    Public Enum _Encoding_Enum
        UTF8 = 65001
    End Enum

    ''' <summary>
    ''' Reads the sheet Arkusz of an .xls or .xlsx file into a table of text columns. Pomin_Wierszy
    ''' rows are skipped first; with Pierwszy_Wiersz_Naglowek the next row gives the column names;
    ''' Tylko_Kolumny returns the columns without rows; Max_Wierszy -1 reads every row; Filtr and
    ''' Sortuj are applied when given. A missing sheet or a file that isn't a workbook throws.
    ''' </summary>
    Public Function JK_Plik_XLS_to_DataTable(Plik As String, Arkusz As String, Kodowanie As _Encoding_Enum,
                                             Pierwszy_Wiersz_Naglowek As Boolean, Pomin_Wierszy As Integer,
                                             Tylko_Kolumny As Boolean, Max_Wierszy As Integer,
                                             Filtr As String, Sortuj As String) As DataTable
        Dim Tabela As New DataTable(Arkusz)
        Dim Ustawienia As New ExcelDataReader.ExcelReaderConfiguration With {.FallbackEncoding = Text.Encoding.GetEncoding(CInt(Kodowanie))}
        Using Strumien = IO.File.Open(Plik, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite),
              Czytnik = ExcelDataReader.ExcelReaderFactory.CreateReader(Strumien, Ustawienia)
            Do Until Czytnik.Name = Arkusz
                If Not Czytnik.NextResult() Then Throw New ArgumentException("Brak arkusza " & Arkusz & " w pliku " & Plik)
            Loop
            Dim Nr As Integer = 0
            While Czytnik.Read()
                Nr += 1
                If Nr <= Pomin_Wierszy Then Continue While
                If Tabela.Columns.Count = 0 Then
                    For i = 0 To Czytnik.FieldCount - 1
                        Tabela.Columns.Add(If(Pierwszy_Wiersz_Naglowek, (Czytnik.GetValue(i) & "").ToString.Trim, "Kolumna" & (i + 1)))
                    Next
                    If Pierwszy_Wiersz_Naglowek Then Continue While
                End If
                If Tylko_Kolumny OrElse (Max_Wierszy >= 0 AndAlso Tabela.Rows.Count >= Max_Wierszy) Then Exit While
                Dim Wiersz As DataRow = Tabela.NewRow
                For i = 0 To Tabela.Columns.Count - 1
                    Wiersz(i) = If(Czytnik.GetValue(i), DBNull.Value)
                Next
                Tabela.Rows.Add(Wiersz)
            End While
        End Using
        If Filtr <> "" OrElse Sortuj <> "" Then Tabela = New DataView(Tabela, Filtr, Sortuj, DataViewRowState.CurrentRows).ToTable
        Return Tabela
    End Function

End Module
