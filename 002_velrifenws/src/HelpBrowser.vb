''' <summary>
''' The internal help browser: a form that shows a help page in its WebBrowser.
''' </summary>
Public Class HelpBrowser
    Inherits Form

    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser

    Public Sub New()
        WebBrowser1 = New System.Windows.Forms.WebBrowser With {.Dock = DockStyle.Fill}
        Me.Controls.Add(WebBrowser1)
        Me.Size = New System.Drawing.Size(800, 600)
        Me.Text = "Help"
    End Sub

End Class
