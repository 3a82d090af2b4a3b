' Stand-in for the Optima ERP object API (not the real program): trade/warehouse documents and their elements.
Namespace CDNHlmn

    Public Class DokumentyHaMag
        Private ReadOnly Sesja As CDNBase.Session

        Friend Sub New(Sesja As CDNBase.Session)
            Me.Sesja = Sesja
        End Sub

        Public Function AddNew() As Object
            Dim Dok As New DokumentHaMag()
            Sesja.Nowe.Add(Dok)
            Return Dok
        End Function
    End Class

    Public Interface IDokumentHaMag
        Property Rodzaj As Integer
        Property TypDokumentu As Integer
        Property NumerObcy As String
        ReadOnly Property NumerPelny As String
        ReadOnly Property Numerator As OP_KASBOLib.Numerator
        Property DataSprzedazy As Date
        Property DataWys As Date
        Property Podmiot As CDNHeal.IKontrahent
        Property Odbiorca As CDNHeal.IKontrahent
        Property PodNazwa1 As String
        Property PodNipKraj As String
        Property OdbNazwa1 As String
        Property OdbNipKraj As String
        Property Export As Integer
        Property TypNB As Integer
        Property SplitPay As Integer
        Property Bufor As Integer
        Property Waluta As Object
        Property Uwagi As String
        ReadOnly Property Elementy As CDNBase.Lista(Of ElementHaMag)
        ReadOnly Property Atrybuty As CDNBase.Lista(Of DokAtrybut)
    End Interface

    Public Class DokumentHaMag
        Implements IDokumentHaMag
        Private _Podmiot, _Odbiorca As CDNHeal.IKontrahent

        Public Property Rodzaj As Integer Implements IDokumentHaMag.Rodzaj
        Public Property TypDokumentu As Integer Implements IDokumentHaMag.TypDokumentu
        Public Property NumerObcy As String Implements IDokumentHaMag.NumerObcy
        Public Property NumerPelny As String Implements IDokumentHaMag.NumerPelny
        Public ReadOnly Property Numerator As New OP_KASBOLib.Numerator() Implements IDokumentHaMag.Numerator
        Public Property DataSprzedazy As Date Implements IDokumentHaMag.DataSprzedazy
        Public Property DataWys As Date Implements IDokumentHaMag.DataWys
        Public Property PodNazwa1 As String Implements IDokumentHaMag.PodNazwa1
        Public Property PodNipKraj As String Implements IDokumentHaMag.PodNipKraj
        Public Property OdbNazwa1 As String Implements IDokumentHaMag.OdbNazwa1
        Public Property OdbNipKraj As String Implements IDokumentHaMag.OdbNipKraj
        Public Property Export As Integer Implements IDokumentHaMag.Export
        Public Property TypNB As Integer Implements IDokumentHaMag.TypNB
        Public Property SplitPay As Integer Implements IDokumentHaMag.SplitPay
        Public Property Bufor As Integer Implements IDokumentHaMag.Bufor
        Public Property Waluta As Object Implements IDokumentHaMag.Waluta
        Public Property Uwagi As String Implements IDokumentHaMag.Uwagi
        Public ReadOnly Property Elementy As New CDNBase.Lista(Of ElementHaMag)() Implements IDokumentHaMag.Elementy
        Public ReadOnly Property Atrybuty As New CDNBase.Lista(Of DokAtrybut)() Implements IDokumentHaMag.Atrybuty

        Public Property Podmiot As CDNHeal.IKontrahent Implements IDokumentHaMag.Podmiot
            Get
                Return _Podmiot
            End Get
            Set(value As CDNHeal.IKontrahent)
                _Podmiot = value
                If value Is Nothing Then Return
                PodNazwa1 = value.Nazwa1 : PodNipKraj = value.NipKraj : Export = value.Export
            End Set
        End Property

        Public Property Odbiorca As CDNHeal.IKontrahent Implements IDokumentHaMag.Odbiorca
            Get
                Return _Odbiorca
            End Get
            Set(value As CDNHeal.IKontrahent)
                _Odbiorca = value
                If value Is Nothing Then Return
                OdbNazwa1 = value.Nazwa1 : OdbNipKraj = value.NipKraj
            End Set
        End Property
    End Class

    Public Class ElementHaMag
        Public Property Towar As CDNTwrb1.Towar
        Public Property TowarNazwa As String
        Public Property Opis As String
        Public Property Ilosc As Double
        Public Property Cena As Double
        Public Property Stawka As Double
        Public Property Flaga As Integer
    End Class

    Public Class DokAtrybut
        Public Property DefAtrybut As Object
        Public Property Wartosc As String
    End Class

End Namespace
