' Shows a translated message in a metro-styled dialog with one, two or three buttons, and reports
' afterwards which one closed it. The constructor picks the title, button labels, visibility and a
' default result from the log type and display type. Each click handler then overwrites the result
' for that display type, records a button number and closes the window. Callers read result and
' selectedButton once the window has closed; closing it any other way leaves the constructor's
' defaults in both.
Imports MahApps.Metro.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class MessageBoxLog
    Inherits MetroWindow

#Region "PRIVATE"
    ''' <summary>
    ''' Preset in the constructor so that closing the window without a button still yields a value:
    ''' Ok for DisplayOK, Cancel for the other two types.
    ''' </summary>
    Private _result As MsgBoxResult
    Private _display As MainWindow.DisplayTypes
    Private _technical As String = "-"
    Private _text As String = "-"
    Private lang As Integer
    ''' <summary>
    ''' Stays -1 unless a button closes the window; then it is 0 for Button3 and 1, 2 or 3 for
    ''' btn_1, btn_Yes and btn_continue.
    ''' </summary>
    Private _selectedButton As Integer = -1
#End Region

    Public ReadOnly Property result As MsgBoxResult
        Get
            Return _result
        End Get
    End Property


    Public ReadOnly Property selectedButton As Integer
        Get
            Return _selectedButton
        End Get
    End Property

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Dim TitleBar As UIElement = GetTemplateChild("PART_TitleBar")


        ' The title bar background is painted white only when the title bar is shown and the
        ' template actually contains that part.
        If (ShowTitleBar And Not TitleBar Is Nothing) Then

            Dim WindowIconBrush As New Media.SolidColorBrush(Colors.White)

            TitleBar.SetValue(Panel.BackgroundProperty, WindowIconBrush)
        End If

    End Sub

    Sub New(ByVal message As String, logType As MainWindow.LogTypes, ByVal lang As Integer, ByVal display As MainWindow.DisplayTypes, ByVal headertext As String, Optional txtButton1 As String = "", Optional txtButton2 As String = "", Optional txtButton3 As String = "", Optional Technical As String = "")
        ' This call is required by the designer.
        Me.lang = lang
        _display = display
        _result = Nothing
        _technical = Technical
        _text = message
        InitializeComponent()

        txtMessage.Text = TranslateHelper.Translate(message, lang, message)
        Dim count = txtMessage.Text.Length

        ' Height grows with the translated text: a 200-character message gives 100 + 100 = 200.
        Me.Height = 100 + (count / 2)
        ' Add any initialization after the InitializeComponent() call.
        If MainWindow.Nz(headertext, "") = "" Then
            Me.Title = TranslateHelper.Translate(TranslationConstants.QCMSGMESSAGE, lang, "Velrifen Message")
            ' The generic title stays for the question and information types; alarm, error and
            ' warning replace it.
            Select Case logType
                Case MainWindow.LogTypes.LogTypAlarm
                    Me.Title = TranslateHelper.Translate(TranslationConstants.QCMSGALARM, lang, "Velrifen Alarm")

                Case MainWindow.LogTypes.LogTypeError
                    Me.Title = TranslateHelper.Translate(TranslationConstants.QCMSGERROR, lang, "Velrifen Error")

                Case MainWindow.LogTypes.LogTypWarning
                    Me.Title = TranslateHelper.Translate(TranslationConstants.QCMSGWARN, lang, "Velrifen Warning")

            End Select
        Else
            Me.Title = TranslateHelper.Translate(headertext, lang, headertext)
        End If


        ' Only ThreeOptions uses the first button, so it starts hidden for every type.
        btn_1.Visibility = Windows.Visibility.Collapsed

        If display = MainWindow.DisplayTypes.DisplayOK Then
            btn_continue.Content = TranslateHelper.Translate("continue")
            btn_continue.Focus()
            btn_Yes.Visibility = Windows.Visibility.Collapsed

            _result = Microsoft.VisualBasic.MsgBoxResult.Ok

        ElseIf display = MainWindow.DisplayTypes.DisplayYesNo Then

            btn_continue.Content = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_NO, lang, "No")
            _result = Microsoft.VisualBasic.MsgBoxResult.Cancel

            btn_Yes.Focus()
            btn_Yes.Visibility = Windows.Visibility.Visible
            btn_Yes.Content = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_YES, lang, "Yes")

        ElseIf display = MainWindow.DisplayTypes.ThreeOptions Then

            ' This No label is overwritten below by txtButton3; each of these three buttons is
            ' shown only if its text is non-empty, so with all three texts empty none of them is
            ' visible.
            btn_continue.Content = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_NO, lang, "No")
            _result = Microsoft.VisualBasic.MsgBoxResult.Cancel

            btn_continue.Focus()
            If txtButton2 <> "" Then
                btn_Yes.Visibility = Windows.Visibility.Visible
            Else
                btn_Yes.Visibility = Windows.Visibility.Collapsed

            End If
            If txtButton3 <> "" Then
                btn_continue.Visibility = Windows.Visibility.Visible
            Else
                btn_continue.Visibility = Windows.Visibility.Collapsed
            End If

            If txtButton1 <> "" Then
                btn_1.Visibility = Windows.Visibility.Visible
            Else
                btn_1.Visibility = Windows.Visibility.Collapsed

            End If

            btn_1.Content = TranslateHelper.Translate(txtButton1)
            btn_Yes.Content = TranslateHelper.Translate(txtButton2)
            btn_continue.Content = TranslateHelper.Translate(txtButton3)

        End If

    End Sub

    ''' <summary>
    ''' Sets only the button number; result keeps its default.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click
        _selectedButton = 0
        Me.Close()
    End Sub

    Private Sub btn_continue_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btn_continue.Click
        ' In ThreeOptions every button sets Ok, so callers tell those choices apart by
        ' selectedButton alone.
        If _display = MainWindow.DisplayTypes.DisplayOK Then
            _result = Microsoft.VisualBasic.MsgBoxResult.Ok
        ElseIf _display = MainWindow.DisplayTypes.DisplayYesNo Then

            _result = Microsoft.VisualBasic.MsgBoxResult.No
        ElseIf _display = MainWindow.DisplayTypes.ThreeOptions Then
            _result = Microsoft.VisualBasic.MsgBoxResult.Ok

        End If
        _selectedButton = 3

        Me.Close()
    End Sub


    Private Sub MessageBoxLog_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles MyBase.SizeChanged
        ' Keeps the message 100 pixels narrower than the window as it resizes.
        txtMessage.Width = Me.Width - 100
    End Sub

    Private Sub btn_Yes_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btn_Yes.Click
        If _display = MainWindow.DisplayTypes.DisplayYesNo Then
            _result = Microsoft.VisualBasic.MsgBoxResult.Yes
        ElseIf _display = MainWindow.DisplayTypes.ThreeOptions Then
            _result = Microsoft.VisualBasic.MsgBoxResult.Ok

        End If
        _selectedButton = 2

        Me.Close()
    End Sub


    Private Sub btn_1_Click(sender As Object, e As RoutedEventArgs) Handles btn_1.Click
        If _display = MainWindow.DisplayTypes.ThreeOptions Then
            _result = Microsoft.VisualBasic.MsgBoxResult.Ok
        End If
        _selectedButton = 1
        Me.Close()
    End Sub

    ''' <summary>
    ''' F12 swaps the message for the technical text given to the constructor, empty if none was
    ''' given; F11 brings back the message as it was passed in, before translation.
    ''' </summary>
    Private Sub KeyUpTrigger(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.Key = Key.F12 Then
            txtMessage.Text = _technical
        End If

        If e.Key = Key.F11 Then
            txtMessage.Text = _text
        End If
    End Sub
End Class
