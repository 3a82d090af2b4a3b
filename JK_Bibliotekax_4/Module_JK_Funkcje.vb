Public Module Module_JK_Ustawienia
    ''' <summary>While True, errors go to the status log.</summary>
    Public _Bledy_Do_Statusu As Boolean = True
    ''' <summary>While True, errors are shown in a message box.</summary>
    Public _Bledy_Do_Komunikatu As Boolean = True
End Module

Public Module Module_JK_Licencja
    ''' <summary>No licence can be had here, so the program runs as the demo version.</summary>
    Public _Czy_Wersja_Demo As Boolean = True
End Module

Public Module JK_Funkcje_Graficzne
    Public Enum _Tlo
        Czerwony
    End Enum

    Public Enum _Ikona
        Blad = MessageBoxIcon.Error
    End Enum
End Module

Public Module JK_Wait_Module
    ''' <summary>Ends the busy state that JK_Powiedz(True) began.</summary>
    Public Sub JK_Wait_Ukryj()
        Application.UseWaitCursor = False
        Cursor.Current = Cursors.Default
    End Sub
End Module

''' <summary>A progress indicator; Form1 keeps one, and nothing calls its members.</summary>
Public Class JK_Progress
End Class

Public Module Module_JK_Funkcje

    ''' <summary>
    ''' Reports an error: to the status log while _Bledy_Do_Statusu, in a message box while
    ''' _Bledy_Do_Komunikatu. The prefix of Opis gives the line its colour, whatever Tlo says.
    ''' </summary>
    Public Sub _Bledy_Obsluga_Komunikatow_Catch(Opis As String, Blad As Exception,
                                                Optional Tlo As JK_Funkcje_Graficzne._Tlo = JK_Funkcje_Graficzne._Tlo.Czerwony,
                                                Optional Ikona As JK_Funkcje_Graficzne._Ikona = JK_Funkcje_Graficzne._Ikona.Blad)
        If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis(Opis & ": " & Blad.Message)
        If _Bledy_Do_Komunikatu Then MessageBox.Show(Rozdziel_Prefiks(Opis, Nothing) & vbNewLine & Blad.Message, Application.ProductName, MessageBoxButtons.OK, CType(Ikona, MessageBoxIcon))
    End Sub

    ''' <summary>Turns the busy state (the wait cursor) on or off around a long task.</summary>
    Public Sub JK_Powiedz(Wlacz As Boolean)
        If Not Wlacz Then JK_Wait_Ukryj() : Return
        Application.UseWaitCursor = True
        Cursor.Current = Cursors.WaitCursor
    End Sub

    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>A cell's date: a Date as it is, else its text read with Format, or with the current culture when Format is empty.</summary>
    Public Function JK_Data_Parse(Wartosc As Object, Format As String) As Date
        If TypeOf Wartosc Is Date Then Return Wartosc
        If Format <> "" Then Return Date.ParseExact(Wartosc.ToString.Trim, Format, Nothing)
        Return Date.Parse(Wartosc.ToString.Trim)
    End Function

End Module
