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

        ' GetTemplateChild returns Nothing when the template lacks PART_TitleBar.
        Dim placeholder = DirectCast(Me.GetTemplateChild("PART_TitleBar"), UIElement)
        If ShowTitleBar And placeholder IsNot Nothing Then
            placeholder.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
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
        ' The first tick, 500 ms later on a thread-pool thread, disposes the timer, so it fires
        ' once. Show runs before that tick.
        timer = New Timer(Sub() TimerBegin(), Nothing, 500, 500)
        Me.Show()

    End Sub

    Private Sub TimerBegin()
        timer.Dispose()
        timer = Nothing
        ' The timer thread cannot touch the window, so the download is queued onto the UI thread.
        Me.Dispatcher.BeginInvoke(Sub()
                                      PrivateDowanloadTemplates()
                                  End Sub)
    End Sub

#End Region 'Methods

End Class
