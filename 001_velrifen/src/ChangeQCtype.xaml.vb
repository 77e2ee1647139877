' Lets the user pick a QC type for a questionnaire model from the active types stored in the
' database. On load it fills the combo box, then shows the model's description and current type.
' The change button writes the chosen item both to the model and to SelectedQCType. The other
' button clears SelectedQCType and closes without touching the model.
Imports System.Windows
Imports ADODB
Partial Public Class ChangeQCtype
    Inherits MahApps.Metro.Controls.MetroWindow

    Dim _QM As QuestionnaireModel
    Private selectedlanguage = LocalSettings.LANGUAGE
    Private _selectedQCtype As String = Nothing

    Public Sub New(QM As QuestionnaireModel)
        ' This call is required by the designer.
        InitializeComponent()

        _QM = QM
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Dim TitleBar As UIElement = Me.GetTemplateChild("PART_TitleBar")
        ' Recolours the title bar only when it is shown and the template supplies that part.
        If ShowTitleBar And Not TitleBar Is Nothing Then
            TitleBar.SetValue(System.Windows.Controls.Panel.BackgroundProperty, New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White))
        End If
    End Sub

    Private Sub TranslateForm()

        selectedlanguage = LocalSettings.LANGUAGE

    End Sub

    Public Property SelectedQCType() As String
        Get
            Return _selectedQCtype
        End Get
        Set(ByVal value As String)
            _selectedQCtype = value
        End Set
    End Property
    Private Sub MetroWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        TranslateForm()
        fillCombo()
        Me.txtText.Text = _QM.Description
        ' Runs after fillCombo so the current type can match a loaded entry.
        Me.cb_list.Text = _QM.QCTYPE
    End Sub

    Private Sub fillCombo()
        Dim rs As Recordset = DBLayer.execute_Query("select * FROM stbl_qctypes where active = true ORDER BY [qc_type];")
        While Not rs.EOF
            ' Each branch advances the recordset, so a failing row cannot stall the loop, and rows
            ' with a null qc_type are skipped.
            Try
                If Not rs.Fields("qc_type").Value Is DBNull.Value Then
                    cb_list.Items.Add(rs.Fields("qc_type").Value.ToString())
                End If
                rs.MoveNext()
            Catch ex As Exception
                MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypWarning)
                rs.MoveNext()
            End Try

        End While
    End Sub
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ' Closing this way leaves SelectedQCType as Nothing and the model's type unchanged.
        _selectedQCtype = Nothing
        Me.Close()
    End Sub

    Private Sub btnChange_Click(sender As Object, e As RoutedEventArgs) Handles btnChange.Click
        ' With nothing selected, the dialog stays open and the model keeps its type.
        If cb_list.SelectedItem Is Nothing Then Return
        _selectedQCtype = cb_list.SelectedItem.ToString()
        _QM.QCTYPE = _selectedQCtype
        Me.Close()
    End Sub
End Class
