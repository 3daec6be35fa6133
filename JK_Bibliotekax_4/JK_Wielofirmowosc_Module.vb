Public Module JK_Wielofirmowosc_Module
    Friend Combo_Firmy As ComboBox

    ''' <summary>
    ''' Fills the form's ComboBox_Bazy_Wielofirmowosc with the configured "Name;Database" companies,
    ''' only the first unless the licence covers several, and selects the first. The other
    ''' argument is not used by this program.
    ''' </summary>
    Public Sub JK_OPT_Wielofirmowosc(ByVal Form As Object, ByVal ParamArray Pozostale() As Object)
        Combo_Firmy = Form.ComboBox_Bazy_Wielofirmowosc
        Dim firmy = Rejestr_Odczytaj(PAR_FIRMY, False).Split("|"c)
        Combo_Firmy.Items.Clear()
        Combo_Firmy.Items.AddRange(If(_Licencja_WersjaNr > 1, firmy, firmy.Take(1).ToArray))
        Combo_Firmy.SelectedIndex = 0
    End Sub
End Module
