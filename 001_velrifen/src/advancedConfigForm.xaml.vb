' Settings window for the database switch, the connection string and the company logo path, all
' kept in LocalSettings. On load the controls are filled from LocalSettings and the logo is
' previewed. Nothing is written back until Button1 copies every control into LocalSettings, calls
' Save and closes, so closing any other way discards the edits. The checkbox handlers keep the
' connection string box editable only while the database option is checked.
Imports System.Windows

Public Class advancedConfigForm
    Inherits MahApps.Metro.Controls.MetroWindow

    Private selectedlanguage As Object

    Private Sub TranslateForm()
        selectedlanguage = LocalSettings.LANGUAGE
        lbl_db_options.Content = TranslateHelper.Translate(TranslationConstants.DB_OPTIONS, selectedlanguage, "Database options")

    End Sub

    Private Sub MetroWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        TranslateForm()
        cbx_db.IsChecked = LocalSettings.enableDB

        ' IsChecked is a nullable Boolean, so only True enables the box, and both False and
        ' Nothing disable it.
        If (cbx_db.IsChecked) Then
            constr.IsEnabled = True
        Else
            constr.IsEnabled = False
        End If

        constr.Text = LocalSettings.connectionstr
        TextBoxCompanyLogo.Text = LocalSettings.companyLogo

        ' An empty or invalid logo path makes the Uri or the bitmap throw, and the error is
        ' swallowed so the window still opens without a preview.
        Try
            Dim myimage As New System.Windows.Media.ImageBrush()
            myimage.ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri(LocalSettings.companyLogo))
            CanvasCompanyLogo.Background = myimage
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        LocalSettings.companyLogo = TextBoxCompanyLogo.Text
        LocalSettings.enableDB = cbx_db.IsChecked
        LocalSettings.connectionstr = constr.Text
        LocalSettings.Save()
        Me.Close()
    End Sub

    Private Sub cbx_db_Click(sender As Object, e As Windows.RoutedEventArgs)

        If (cbx_db.IsChecked) Then
            constr.IsEnabled = True
        Else
            constr.IsEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' Checked and Unchecked run the same test, so the box follows the checkbox whichever way its
    ''' state changes.
    ''' </summary>
    Private Sub cbx_db_Checked(sender As Object, e As Windows.RoutedEventArgs) Handles cbx_db.Checked
        If (cbx_db.IsChecked) Then
            constr.IsEnabled = True
        Else
            constr.IsEnabled = False
        End If
    End Sub

    Private Sub cbx_db_Unchecked(sender As Object, e As Windows.RoutedEventArgs) Handles cbx_db.Unchecked
        If (cbx_db.IsChecked) Then
            constr.IsEnabled = True
        Else
            constr.IsEnabled = False
        End If


    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCompanyLogo.Click
        Dim dlg As New Microsoft.Win32.OpenFileDialog

        dlg.DefaultExt = ".jpg"
        dlg.Filter = "Images|*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.tif;*.tiff|All Files|*.*"


        If dlg.ShowDialog() = True Then
            Try
                Dim myimage As New System.Windows.Media.ImageBrush()
                myimage.ImageSource = New System.Windows.Media.Imaging.BitmapImage(New Uri(dlg.FileName))
                CanvasCompanyLogo.Background = myimage
                ' The path is stored only after the image loads, so a file that fails to load
                ' keeps the previous path and shows a warning instead.
                TextBoxCompanyLogo.Text = dlg.FileName
            Catch ex As Exception
                MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypWarning)
            End Try
        End If

    End Sub

    Private Sub ButtonCompanyLogo_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCompanyLogo.Click

    End Sub

    Private Sub ButtonResetDBConnection_Click(sender As Object, e As RoutedEventArgs) Handles ButtonResetDBConnection.Click
        Dim AppDir As [String] = AppDomain.CurrentDomain.BaseDirectory
        ' BaseDirectory normally ends with a separator, so a base of C:\App\ gives Data
        ' Source=C:\App\qcbase.MDB, and only the text box changes until Button1 saves it.
        constr.Text = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + AppDir + "qcbase.MDB"
    End Sub
End Class
