' Shows a splash window while template files are downloaded into Documents\Velrifen.
' downloadTemplates shows the window and starts a System.Threading.Timer with a 500 ms delay. Its
' callback disposes the timer and hands the download to the window's Dispatcher, because the
' download updates the label and the progress bar. PrivateDownloadTemplates reads a content file
' listing the templates and fetches each one. It then closes the window and raises
' DownloadTemplatesDone, whether or not an error occurred.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Threading

Partial Public Class SplashScreen
    Inherits MahApps.Metro.Controls.MetroWindow
#Region "fields"
    Public Event DownloadTemplatesDone As EventHandler

    Private timer As Timer
    Private Delegate Sub UpdateProgressBarDelegate(ByVal dp As DependencyProperty, ByVal value As Object)
    Private selectedlanguage = LocalSettings.LANGUAGE
    Private max As Integer
    Public Sub New()
        InitializeComponent()

    End Sub

    Private Sub TranslateForm()
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Dim titleBar = DirectCast(Me.GetTemplateChild("PART_TitleBar"), UIElement)
        ' The white background is applied only when the title bar is shown and the template
        ' actually provides PART_TitleBar.
        If ShowTitleBar And titleBar IsNot Nothing Then
            titleBar.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If
    End Sub

    Public Property MaxValue() As Integer
        Get
            Return max
        End Get
        Set(value As Integer)
            max = value
        End Set
    End Property
#End Region 'fields

#Region "Methods"
    Public Sub downloadTemplates()
        ' Timer callbacks run on a pool thread. The first callback disposes the timer and clears
        ' the field, so the repeating period does not restart the download.
        timer = New Timer(Sub() TimerBegin(), Nothing, 500, 500)
        Me.Show()

    End Sub

    Private Sub TimerBegin()
        timer.Dispose()
        timer = Nothing
        ' BeginInvoke queues the download on the window's thread, which is the only thread allowed
        ' to change its controls.
        Me.Dispatcher.BeginInvoke(Sub()
                                      PrivateDownloadTemplates()
                                  End Sub)
    End Sub

    ''' <summary>
    ''' Downloads the templates that the content file at LocalSettings.downloadlink lists (one
    ''' &lt;file&gt; element each) into Documents\Velrifen, then closes and reports that it is done.
    ''' </summary>
    Private Sub PrivateDownloadTemplates()
        Dim target = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Velrifen")
        Try
            IO.Directory.CreateDirectory(target)
            Using client As New Net.WebClient
                Dim content = XDocument.Parse(client.DownloadString(LocalSettings.downloadlink & LocalSettings.contentfilename))
                Dim files = content.Descendants("file").Select(Function(f) f.Value.Trim).ToList
                MaxValue = files.Count
                ' Math.Max keeps the maximum at least 1, so with 0 listed files the bar stays
                ' valid at value 0 of 1.
                ProgressBar1.Maximum = Math.Max(1, files.Count)
                For Each file In files
                    Label1.Content = file
                    ' The remote URL uses the entry as listed, but only its file name part is kept
                    ' locally, so "sub/a.docx" is saved as Velrifen\a.docx.
                    client.DownloadFile(LocalSettings.downloadlink & file, IO.Path.Combine(target, IO.Path.GetFileName(file)))
                    ProgressBar1.Value += 1
                Next
            End Using
        Catch ex As Exception
            ' Any failure stops the remaining downloads, whether it comes from creating the
            ' folder, a download or XML parsing; files saved before the failure stay on disk.
            MainWindow.QCMsgBox(TranslateHelper.Translate(TranslationConstants.DOWNLOAD_ERROR, selectedlanguage, "Download error") & ": " & ex.Message, MainWindow.LogTypes.LogTypWarning)
        End Try
        Close()
        RaiseEvent DownloadTemplatesDone(Me, EventArgs.Empty)
    End Sub

#End Region 'Methods

End Class
