' Hosts a PDF viewer in a MetroWindow with its own buttons for minimize, maximize, restore and
' close. Maximizing stores the window's position and size in shared fields, and restoring reads
' them back, so restore relies on a maximize having run first. The maximize and restore buttons
' swap visibility so only one of them shows at a time.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports MahApps.Metro.Controls

Public Class PdfViewerView
    Inherits MetroWindow

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' CType yields Nothing when the template has no PART_TitleBar, which the next check guards
        ' against.
        Dim elementWithBg As UIElement = CType(Me.GetTemplateChild("PART_TitleBar"), UIElement)
        If Me.ShowTitleBar And Not elementWithBg Is Nothing Then
            elementWithBg.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If

    End Sub

    Sub SetPdfPath(path As String)
        Try
            PdfViewerHost1.PdfPath = path
        Catch ex As Exception
            ' The path is appended so the failing file can be identified.
            MsgBox(ex.Message & " Temp File: " & path)
        End Try
    End Sub

    ''' <summary>
    ''' These stay zero until the first maximize, so a restore before then would use zero bounds.
    ''' </summary>
    Dim rLeft, rTop, rWidth, rHeight As Double


    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Me.WindowState = Windows.WindowState.Minimized
    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        Me.WindowState = Windows.WindowState.Normal
        Me.Left = rLeft
        Me.Top = rTop
        Me.RenderSize = New Size(rWidth, rHeight)
        Button2.Visibility = Windows.Visibility.Collapsed
        Button4.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub Button4_Click(sender As Object, e As RoutedEventArgs) Handles Button4.Click
        ' These are captured before maximizing, because afterwards these properties report the
        ' maximized bounds.
        rLeft = Left
        rTop = Top
        rWidth = ActualWidth
        rHeight = ActualHeight

        Button4.Visibility = Windows.Visibility.Collapsed
        Button2.Visibility = Windows.Visibility.Visible
        Me.WindowState = Windows.WindowState.Maximized
    End Sub
End Class
