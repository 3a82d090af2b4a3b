''' <summary>
''' The program's base window: the status bar TSL_Status at the bottom and the button _Form_Opcje
''' that opens the settings window. The flags that the callers pass after the icon are not used.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public WithEvents _Form_Opcje As New Button With {.Text = "Opcje", .Size = New Size(120, 23)}
    Public StatusStrip1 As New StatusStrip With {.AutoSize = False, .Height = 22}
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}

    Public Sub New()
        StatusStrip1.Items.Add(TSL_Status)
        Controls.Add(_Form_Opcje)
        Controls.Add(StatusStrip1)
    End Sub

    ''' <summary>Keeps the options button just above the status bar, whatever size the window takes.</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        _Form_Opcje.Top = ClientSize.Height - StatusStrip1.Height - _Form_Opcje.Height - 2
    End Sub

    Public Sub TSL_Status_Ustaw_Ikone(Ikona As Image, ParamArray Opcje() As Object)
        TSL_Status.Image = Ikona
        StatusStrip1.Refresh()
    End Sub

    Private Sub _Form_Opcje_Click(sender As Object, e As EventArgs) Handles _Form_Opcje.Click
        Using Okno As New Form_Opcje
            Okno.ShowDialog(Me)
        End Using
    End Sub
End Class

Public Module Form_Pusta_Module
    Public Sub TSL_Status_Ustaw_IkoneTekst(Forma As Form_Pusta, Ikona As Image, Tekst As String, ParamArray Opcje() As Object)
        If Forma Is Nothing Then Return
        Forma.TSL_Status.Text = Tekst
        Forma.TSL_Status_Ustaw_Ikone(Ikona)
    End Sub
End Module
