Imports Microsoft.Win32

''' <summary>
''' Settings in HKEY_CURRENT_USER\Software\JK\&lt;program name&gt;, or in Software\JK itself when
''' Wspolny is True.
''' </summary>
Public Module JK_Rejestry

    Private Function Klucz(ByVal Wspolny As Boolean) As String
        Return "Software\JK" & If(Wspolny, "", "\" & Application.ProductName)
    End Function

    Public Sub Rejestr_Zapisz(ByVal Nazwa As String, ByVal Wartosc As String, ByVal Wspolny As Boolean)
        Using k = Registry.CurrentUser.CreateSubKey(Klucz(Wspolny))
            k.SetValue(Nazwa, Wartosc)
        End Using
    End Sub

    ''' <summary>The stored value; when none, the registered parameter's default, else "".</summary>
    Public Function Rejestr_Odczytaj(ByVal Nazwa As String, ByVal Wspolny As Boolean) As String
        Using k = Registry.CurrentUser.OpenSubKey(Klucz(Wspolny))
            Dim wartosc = k?.GetValue(Nazwa)
            If wartosc IsNot Nothing Then Return wartosc.ToString
        End Using
        Dim par As JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy = Nothing
        If JK_Module1.MyApp_Par_Dodatkowe.Lista.TryGetValue(Nazwa, par) Then Return par.Domyslna
        Return ""
    End Function
End Module
