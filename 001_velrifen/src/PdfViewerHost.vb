''' <summary>
''' Shows a PDF file, for the print preview: a browser element opened on the file.
''' </summary>
Public Class PdfViewerHost
    Inherits ContentControl

    Private ReadOnly browser As New WebBrowser
    Private _pdfPath As String

    Public Sub New()
        Content = browser
    End Sub

    Public Property PdfPath As String
        Get
            Return _pdfPath
        End Get
        Set(value As String)
            If Not IO.File.Exists(value) Then Throw New IO.FileNotFoundException("PDF file not found", value)
            _pdfPath = value
            browser.Navigate(New Uri(IO.Path.GetFullPath(value)))
        End Set
    End Property

End Class
