' Shows the terms-and-conditions page in an always-on-top window and saves the user's choice to
' LocalSettings; accepting hides the window, declining ends the process.
Imports System.Windows
Imports MahApps.Metro.Controls

Public Class Termsandconditions
    Inherits MahApps.Metro.Controls.MetroWindow

    Private Sub btnAccept_Click(sender As Object, e As RoutedEventArgs) Handles btnAccept.Click
        LocalSettings.terms = "accept"
        LocalSettings.Save()
        Me.Hide()
    End Sub

    Private Sub btndecline_Click(sender As Object, e As RoutedEventArgs) Handles btndecline.Click
        LocalSettings.terms = "decline"
        ' Saved before Environment.Exit(0), which ends the process at once so nothing after it
        ' runs.
        LocalSettings.Save()
        Environment.Exit(0)
    End Sub

    Private Sub Grid1_Loaded(sender As Object, e As RoutedEventArgs) Handles Grid1.Loaded
        Me.Topmost = True
        WebBrowser1.Navigate(LocalSettings.termsandconditionslink)
    End Sub
End Class
