''' <summary>The licence: this build is the demo, and no key exists that changes it.</summary>
Public Module Module_JK_Licencja
    Public Const _Czy_Wersja_Demo As Boolean = True
    Public Const _Licencja_Wersja As String = "DEMO"
    Public Const _Licencja_WersjaNr As Integer = 0
End Module
