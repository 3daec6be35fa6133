Public Module Module_JK_Funkcje

    ''' <summary>
    ''' With Szyfruj the text is encoded with the key (a default key when it is empty): each UTF-8
    ''' byte XOR the key's character, in Base64. Without Szyfruj the text is returned unchanged.
    ''' </summary>
    Public Function JK_Kr(ByVal Tekst As String, ByVal Szyfruj As Boolean, ByVal Klucz As String) As String
        If Not Szyfruj Then Return Tekst
        If Klucz = "" Then Klucz = "JK_Bibliotekax_4"
        Dim bajty = Text.Encoding.UTF8.GetBytes(Tekst)
        For i = 0 To bajty.Length - 1
            bajty(i) = bajty(i) Xor CByte(AscW(Klucz(i Mod Klucz.Length)) And 255)
        Next
        Return Convert.ToBase64String(bajty)
    End Function

    ''' <summary>Does nothing: called where a failure is to be ignored.</summary>
    Public Sub oo()
    End Sub
End Module
