Public Module JK_Struktury

    ''' <summary>The program's own parameters, set in the options dialog and kept in the registry.</summary>
    Public Class MyApp_Par_Dodatkowe_Class
        ''' <summary>The parameters by name, in the order they were registered.</summary>
        Public Lista As New Dictionary(Of String, Par_Dodatkowy)

        Public Class Par_Dodatkowy
            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                TextBox
                ComboBox_Lista
            End Enum

            Public Nazwa As String
            Public Domyslna As String
            Public Opis As String
            Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Lista As String()
        End Class

        ''' <summary>Registers a parameter; registering a name again replaces the earlier entry.</summary>
        Public Sub AddNew(ByVal Nazwa As String, ByVal Domyslna As String, ByVal Opis As String,
                          ByVal Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow, ByVal Lista As String())
            Me.Lista(Nazwa) = New Par_Dodatkowy With {.Nazwa = Nazwa, .Domyslna = Domyslna, .Opis = Opis, .Typ = Typ, .Lista = Lista}
        End Sub
    End Class
End Module
