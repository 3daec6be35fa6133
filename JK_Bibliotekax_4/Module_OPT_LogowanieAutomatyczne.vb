Public Module Module_OPT_LogowanieAutomatyczne
    Private JK_OPT_Aplikacja As CDNBase.Application
    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession

    ''' <summary>
    ''' Logs in to Optima with the stored operator and password, to Firma or, when it is Nothing, to
    ''' the company chosen in the combo. On failure shows the reason and returns False.
    ''' </summary>
    Public Function JK_CDN_LogowanieAutomatyczne(ByVal Moduly As String, ByVal Firma As String) As Boolean
        Try
            If Firma Is Nothing Then Firma = Combo_Firmy.Text.Split(";"c)(0)
            JK_OPT_Aplikacja = New CDNBase.Application
            JK_OPT_Login = JK_OPT_Aplikacja.Login(Rejestr_Odczytaj(PAR_OPERATOR, False), Rejestr_Odczytaj(PAR_HASLO_OPERATORA, False), Firma, Moduly)
            Return True
        Catch ex As Exception
            Wylogowanie()
            JK_Komunikat(_Tlo.Czerwone, _Ikona.Stop_, "Błąd logowania do Optimy", ex.Message)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie()
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
        JK_OPT_Aplikacja = Nothing
    End Sub
End Module
