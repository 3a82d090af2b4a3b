''' <summary>
''' The status log: a window that lists the lines of the file load and the import in order. The prefix
''' #Z #C #N #P or #S gives a line its colour (green, red, blue, orange, grey) and is not shown.
''' The flags that the callers pass after the text are not used.
''' </summary>
Public Module Module_Form_Status
    Public Form_Status As Form
    Public Lista_Statusow As ListView

    Private ReadOnly Kolory As New Dictionary(Of String, Color) From {
        {"#Z", Color.Green}, {"#C", Color.Red}, {"#N", Color.Blue}, {"#P", Color.Orange}, {"#S", Color.Gray}}

    Friend Function Rozdziel_Prefiks(Opis As String, ByRef Kolor As Color) As String
        If Opis.Length >= 2 AndAlso Kolory.TryGetValue(Opis.Substring(0, 2), Kolor) Then Return Opis.Substring(2)
        Kolor = Color.Black
        Return Opis
    End Function

    Public Sub Form_Status_Dodaj_Opis(Opis As String, ParamArray Opcje() As Object)
        If Form_Status Is Nothing OrElse Form_Status.IsDisposed Then
            Form_Status = New Form With {.Text = "Status", .Size = New Size(640, 400), .ShowInTaskbar = False}
            Lista_Statusow = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .HeaderStyle = ColumnHeaderStyle.None}
            Lista_Statusow.Columns.Add("", 1200)
            Form_Status.Controls.Add(Lista_Statusow)
        End If
        Dim Kolor As Color
        Dim Tekst As String = Rozdziel_Prefiks(Opis, Kolor)
        Lista_Statusow.Items.Add(New ListViewItem(Tekst) With {.ForeColor = Kolor}).EnsureVisible()
        If Not Form_Status.Visible Then Form_Status.Show()
    End Sub

    Public Sub Form_Status_Dodaj_Opis_Debug(Opis As String, ParamArray Opcje() As Object)
        Form_Status_Dodaj_Opis(Opis)
    End Sub

    Public Sub Form_Status_Kasuj_Poprzedne_Statusy()
        If Lista_Statusow IsNot Nothing Then Lista_Statusow.Items.Clear()
    End Sub

End Module
