''' <summary>
''' The documents that the file load reads from the sheet and the import writes to Optima. The
''' three structures are value types: Nothing resets one, and each list is made on its first add,
''' so every document keeps its own lines and attributes.
''' </summary>
Public Module JK_Struktury

    Public Enum RodzajTransakcji_Enum
        Odwrocony = 1
        Proforma = 2
    End Enum

    Public Enum Dokument_Typ_NB_Enum
        Netto = 1
        Brutto = 2
    End Enum

    Public Enum StawkaVAT_Flaga_Enum
        ZW = 1
        Normalna = 2
        NP = 4
    End Enum

    ''' <summary>Adds Element to Lista, making the list on the first add.</summary>
    Private Sub Dodaj_Do_Listy(Of T)(ByRef Lista As List(Of T), Element As T)
        If Lista Is Nothing Then Lista = New List(Of T)
        Lista.Add(Element)
    End Sub

    Public Structure Atrybuty_Class
        Public Enum Atrybut_Typ
            Dok_Fiskalny
        End Enum

        Public Structure Atrybut
            Public Typ As Atrybut_Typ
            Public Kod As String
            Public Wartosc As String
        End Structure

        Public Lista As List(Of Atrybut)

        Public Sub DodajAtrybut(Nowy As Atrybut)
            Dodaj_Do_Listy(Lista, Nowy)
        End Sub
    End Structure

    Public Structure Dokument_HA_Class
        Public Structure Kontrahent_HA
            Public Kod As String
        End Structure

        Public Structure Pozycja_HA
            Public KodTowaru As String
            Public Nazwa As String
            Public Opis As String
            Public Ilosc As Double
            Public CenaT As Double
            Public CenaWWD As Double
            Public StawkaVAT As Double
            Public StawkaVAT_FLAGA As StawkaVAT_Flaga_Enum
            Public Atrybuty As Atrybuty_Class

            Public Sub Inicjuj_Wartosci()
                KodTowaru = "" : Nazwa = "" : Opis = ""
                StawkaVAT_FLAGA = StawkaVAT_Flaga_Enum.Normalna
            End Sub
        End Structure

        Public NumerPelny As String
        Public Data_Dokumentu As Date
        Public Data_Operacji As Date
        Public Data_Wystawienia As Date
        Public Termin As Date
        Public Waluta As String
        Public MPP As Boolean
        Public Platnik As Kontrahent_HA
        Public Odbiorca As Kontrahent_HA
        Public RodzajTransakcji As RodzajTransakcji_Enum
        Public Typ_NB As Dokument_Typ_NB_Enum
        Public Opis As String
        Public Atrybuty As Atrybuty_Class
        Public Pozycje As List(Of Pozycja_HA)

        Public Sub DodajPozycje(Pozycja As Pozycja_HA)
            Dodaj_Do_Listy(Pozycje, Pozycja)
        End Sub

        Public Sub Atrybuty_AddNew(Nowy As Atrybuty_Class.Atrybut)
            Atrybuty.DodajAtrybut(Nowy)
        End Sub
    End Structure

    Public Structure Dokumenty_HA_Class
        Public Dokumenty_HA As List(Of Dokument_HA_Class)

        Public Sub AddNew(Dokument As Dokument_HA_Class)
            Dodaj_Do_Listy(Dokumenty_HA, Dokument)
        End Sub
    End Structure

End Module
