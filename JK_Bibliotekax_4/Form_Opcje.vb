''' <summary>A parameter of the program: its name, default value, settings group and allowed values (Nothing: any).</summary>
Public Class JK_Parametr
    Public Nazwa As String
    Public Domyslna As String
    Public Grupa As String
    Public Dozwolone As String()
End Class

Public Class JK_Parametry
    Public ReadOnly Parametry As New List(Of JK_Parametr)

    ''' <summary>Registers a parameter; a name registered again replaces the earlier one. Opis is not used.</summary>
    Public Sub AddNew(Nazwa As String, Domyslna As String, Grupa As String, Dozwolone As String(), Opis As Object)
        Parametry.RemoveAll(Function(p) p.Nazwa = Nazwa)
        Parametry.Add(New JK_Parametr With {.Nazwa = Nazwa, .Domyslna = Domyslna, .Grupa = Grupa, .Dozwolone = Dozwolone})
    End Sub
End Class

Public Module JK_Module1
    Public MyApp_Par_Dodatkowe As New JK_Parametry
End Module

''' <summary>The parameters' values, under a registry key of the running program (current user).</summary>
Public Module JK_Rejestry
    Private ReadOnly Property Klucz As String
        Get
            Return "HKEY_CURRENT_USER\Software\JK_Bibliotekax_4\" & Application.ProductName
        End Get
    End Property

    ''' <summary>The saved value, else the registered default ("" for a name never registered). The flags are not used.</summary>
    Public Function Rejestr_Odczytaj(Nazwa As String, ParamArray Opcje() As Object) As Object
        Dim Parametr = MyApp_Par_Dodatkowe.Parametry.Find(Function(p) p.Nazwa = Nazwa)
        Return If(Microsoft.Win32.Registry.GetValue(Klucz, Nazwa, Nothing), If(Parametr Is Nothing, "", Parametr.Domyslna))
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As String)
        Microsoft.Win32.Registry.SetValue(Klucz, Nazwa, Wartosc)
    End Sub
End Module

''' <summary>
''' The settings window: the registered parameters by group with their values, a drop-down where
''' allowed values are given; Zapisz saves the changed values to the registry.
''' </summary>
Public Class Form_Opcje
    Inherits Form

    Public DGV As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                         .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Public WithEvents Button_Zapisz As New Button With {.Text = "Zapisz", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Opcje"
        Size = New Size(800, 450)
        DGV.Columns.Add("Grupa", "Grupa")
        DGV.Columns.Add("Parametr", "Parametr")
        DGV.Columns.Add("Wartosc", "Wartość")
        DGV.Columns(0).ReadOnly = True
        DGV.Columns(1).ReadOnly = True
        For Each Parametr In MyApp_Par_Dodatkowe.Parametry.OrderBy(Function(p) p.Grupa)
            Dim Nr As Integer = DGV.Rows.Add(Parametr.Grupa, Parametr.Nazwa)
            If Parametr.Dozwolone IsNot Nothing Then
                Dim Lista As New DataGridViewComboBoxCell
                Lista.Items.AddRange(Parametr.Dozwolone)
                DGV.Rows(Nr).Cells(2) = Lista
            End If
            DGV.Rows(Nr).Cells(2).Value = Rejestr_Odczytaj(Parametr.Nazwa).ToString
        Next
        Controls.Add(DGV)
        Controls.Add(Button_Zapisz)
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        DGV.EndEdit()
        For Each Wiersz As DataGridViewRow In DGV.Rows
            Dim Wartosc As String = Wiersz.Cells(2).Value & ""
            If Wartosc <> Rejestr_Odczytaj(Wiersz.Cells(1).Value).ToString Then Rejestr_Zapisz(Wiersz.Cells(1).Value, Wartosc)
        Next
        Close()
    End Sub
End Class
