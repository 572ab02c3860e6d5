''' <summary>
''' The main window. Module2 shows its progress in Progress_Label through the form's default
''' instance.
''' </summary>
Public Class GALSABEX_WebForm
    Inherits System.Windows.Forms.Form

    Friend Progress_Label As System.Windows.Forms.Label

    Public Sub New()
        Progress_Label = New System.Windows.Forms.Label
        Progress_Label.Dock = System.Windows.Forms.DockStyle.Fill
        Progress_Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Controls.Add(Progress_Label)
        ClientSize = New System.Drawing.Size(480, 120)
        Text = "vchecker"
    End Sub

End Class
