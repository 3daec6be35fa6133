Public Module Module_Komunikat
    Public Enum _Tlo
        Czerwone
    End Enum

    Public Enum _Ikona
        Stop_
    End Enum

    Public Enum _Button_Ikona
        Brak
        OK
    End Enum

    ''' <summary>
    ''' Shows the message with its title and a stop icon and returns the answer. The other arguments
    ''' are not used by this program.
    ''' </summary>
    Public Function JK_Komunikat(ByVal Tlo As _Tlo, ByVal Ikona As _Ikona, ByVal Tytul As String, ByVal Tresc As String,
                                 ByVal ParamArray Pozostale() As Object) As DialogResult
        Return MessageBox.Show(Tresc, Tytul, MessageBoxButtons.OK, MessageBoxIcon.Stop)
    End Function
End Module
