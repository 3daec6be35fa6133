''' <summary>The status window: the log of what the program did.</summary>
Public Class JK_Form_Status
    Inherits Form
    Friend Opis As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}

    Public Sub New()
        Text = "Status"
        Size = New Size(600, 400)
        Controls.Add(Opis)
    End Sub
End Class

Public Module Module_Form_Status
    Private Okno As JK_Form_Status

    ''' <summary>
    ''' Appends a line to the status window, opened on first use and again after it is closed. A
    ''' leading #C (the line is red), #P or #S is not shown. The other arguments are not used by
    ''' this program.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(ByVal Opis As String, ByVal ParamArray Pozostale() As Object)
        If Okno Is Nothing OrElse Okno.IsDisposed Then Okno = New JK_Form_Status
        Okno.Show()
        Dim znacznik = Left(Opis, 2)
        If znacznik = "#C" Or znacznik = "#P" Or znacznik = "#S" Then Opis = Mid(Opis, 3)
        Okno.Opis.SelectionStart = Okno.Opis.TextLength
        Okno.Opis.SelectionColor = If(znacznik = "#C", Color.Red, Color.Black)
        Okno.Opis.SelectedText = Opis & vbNewLine
    End Sub
End Module
