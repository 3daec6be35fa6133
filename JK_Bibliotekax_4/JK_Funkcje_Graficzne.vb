Public Module JK_Funkcje_Graficzne

    ''' <summary>
    ''' Each button of the form turns flat while the mouse is over it, so its border colour shows.
    ''' </summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(ByVal Form As Form)
        For Each przycisk In Form.Controls.OfType(Of Button)()
            AddHandler przycisk.MouseEnter, Sub() przycisk.FlatStyle = FlatStyle.Flat
            AddHandler przycisk.MouseLeave, Sub() przycisk.FlatStyle = FlatStyle.Standard
        Next
    End Sub
End Module
