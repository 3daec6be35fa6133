''' <summary>A small borderless window with a running progress bar.</summary>
Public Class JK_Progress
    Inherits Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        ' Manual placement, so the Location set by JK_Progres_Pokaz_Center_Form is used.
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        TopMost = True
        Size = New Size(260, 24)
        Controls.Add(New ProgressBar With {.Style = ProgressBarStyle.Marquee, .Dock = DockStyle.Fill})
    End Sub
End Class

Public Module module_jk_progres
    Public Sub JK_Progres_Pokaz_Center_Form(ByVal Form As Form, ByVal Progres As JK_Progress)
        ' Centres the bar over Form in screen coordinates: a 600-wide form at Left 100 gives 100 +
        ' (600 - 260) \ 2 = 270.
        Progres.Location = New Point(Form.Left + (Form.Width - Progres.Width) \ 2, Form.Top + (Form.Height - Progres.Height) \ 2)
        Progres.Show()
        ' Processes pending messages so the bar is painted before the caller's work starts.
        Application.DoEvents()
    End Sub

    Public Sub JK_Progres_Ukryj(ByVal Progres As JK_Progress)
        Progres.Hide()
    End Sub
End Module
