''' <summary>
''' Global state: registered options, read by the options dialog and registry lookups.
''' </summary>
Public Module JK_Module1
    Public MyApp_Par_Dodatkowe As New JK_Struktury.MyApp_Par_Dodatkowe_Class
    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Sprawdzac_Wersje As Boolean = True
End Module
