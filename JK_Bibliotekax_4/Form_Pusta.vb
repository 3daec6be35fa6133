''' <summary>
''' The base window of the maker's programs: a connection strip at the top, a status strip at the
''' bottom (both hidden until the program shows them) and the "Opcje" link to the options dialog.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top, .Visible = False}
    Public SS_Dolny As New StatusStrip With {.Visible = False}
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True}
    Public WithEvents _Form_Opcje As New LinkLabel With {.Text = "Opcje", .AutoSize = True}

    Public Sub New()
        SS_Gorny.Items.Add(New ToolStripStatusLabel)
        SS_Dolny.Items.Add(TSL_Status)
        Controls.AddRange({_Form_Opcje, SS_Gorny, SS_Dolny})
    End Sub

    ''' <summary>
    ''' One row per registered parameter: its name and a list or a text box with the stored value.
    ''' OK stores every value; Cancel stores nothing.
    ''' </summary>
    Private Sub _Form_Opcje_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles _Form_Opcje.LinkClicked
        Using okno As New Form With {.Text = "Opcje", .AutoSize = True, .FormBorderStyle = FormBorderStyle.FixedDialog,
                                     .StartPosition = FormStartPosition.CenterScreen, .MaximizeBox = False, .MinimizeBox = False}
            Dim tabela As New TableLayoutPanel With {.AutoSize = True, .ColumnCount = 2, .Dock = DockStyle.Fill}
            Dim pola As New Dictionary(Of String, Control)
            For Each par In JK_Module1.MyApp_Par_Dodatkowe.Lista.Values
                Dim pole As Control
                Dim wartosc = JK_Rejestry.Rejestr_Odczytaj(par.Nazwa, False)
                If par.Typ = JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox_Lista Then
                    Dim lista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                    lista.Items.AddRange(par.Lista)
                    lista.SelectedIndex = lista.Items.IndexOf(wartosc)
                    pole = lista
                Else
                    pole = New TextBox With {.Text = wartosc}
                End If
                pole.Width = 250
                tabela.Controls.Add(New Label With {.Text = par.Nazwa, .AutoSize = True, .Anchor = AnchorStyles.Left})
                tabela.Controls.Add(pole)
                pola(par.Nazwa) = pole
            Next
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            Dim anuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel}
            tabela.Controls.Add(ok)
            tabela.Controls.Add(anuluj)
            okno.Controls.Add(tabela)
            okno.AcceptButton = ok
            okno.CancelButton = anuluj
            If okno.ShowDialog(Me) = DialogResult.OK Then
                For Each pole In pola
                    JK_Rejestry.Rejestr_Zapisz(pole.Key, pole.Value.Text, False)
                Next
            End If
        End Using
    End Sub
End Class
