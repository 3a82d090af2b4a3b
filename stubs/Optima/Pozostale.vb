' Stand-in for the Optima ERP object API (not the real program): contractors, goods and the document numerator.
Namespace CDNHeal

    Public Interface IKontrahent
        Property ID As Integer
        Property Akronim As String
        Property Nazwa1 As String
        Property NipKraj As String
        Property Export As Integer
    End Interface

    Public Class Kontrahent
        Implements IKontrahent
        Public Property ID As Integer Implements IKontrahent.ID
        Public Property Akronim As String Implements IKontrahent.Akronim
        Public Property Nazwa1 As String Implements IKontrahent.Nazwa1
        Public Property NipKraj As String Implements IKontrahent.NipKraj
        Public Property Export As Integer Implements IKontrahent.Export

        Public Sub New(r As DataRow)
            ID = r("Knt_KntId") : Akronim = r("Knt_Kod") : Nazwa1 = r("Knt_Nazwa1") : NipKraj = r("Knt_NipKraj") : Export = r("Knt_Export")
        End Sub
    End Class

End Namespace

Namespace CDNTwrb1

    Public Class Towary
        Inherits CDNBase.Tabela

        Public Sub New(Polaczenie As String)
            MyBase.New(Polaczenie, "Towary", Function(r) New Towar With {.ID = r("Twr_TwrId"), .Kod = r("Twr_Kod"), .Nazwa = r("Twr_Nazwa")})
        End Sub
    End Class

    Public Class Towar
        Public Property ID As Integer
        Public Property Kod As String
        Public Property Nazwa As String
    End Class

End Namespace

Namespace OP_KASBOLib

    Public Class Numerator
        Public Property DefinicjaDokumentu As Object
    End Class

End Namespace
