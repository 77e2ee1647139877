' A details window lists a questionnaire model's header, sender, answerer and question-status data
' as chapter/property/value rows in a grid. Some rows carry an action that changes the model when
' double-clicked. The caller sets QM, and on Loaded the window records its geometry, checks the
' database settings and calls reload, which rebuilds the rows from the model. The double-click
' handler dispatches on the row's action key, changes the in-memory model (sometimes through a
' dialog) and rebuilds the rows. The save button writes the model in edit mode and closes the
' window.
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input
Imports GalaSoft.MvvmLight.Messaging

Partial Public Class QuestionnaireDetails
    Inherits MahApps.Metro.Controls.MetroWindow


    ''' <summary>
    ''' This initializer runs when the window is constructed, so GetLanguage may write LocalSettings
    ''' and call Save at that point.
    ''' </summary>
    Dim selectedlanguage As Integer = GetLanguage()

    ''' <summary>
    ''' Backing field shared by every method below. While it is Nothing, reload leaves the grid
    ''' empty.
    ''' </summary>
    Dim _QM As QuestionnaireModel


    ''' <summary>
    ''' The title bar is painted white only when ShowTitleBar is true and the template contains a
    ''' part of that name. The empty branch skips the case where the part is missing.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Dim TitleBar As UIElement = Me.GetTemplateChild("PART_TitleBar")
        If ShowTitleBar Then
            If TitleBar Is Nothing Then
            Else
                TitleBar.SetValue(BackgroundProperty,
                       New SolidColorBrush(Colors.White))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set this before the window loads, because the setter does not call reload and the grid is
    ''' filled only from Loaded and the action handler.
    ''' </summary>
    Property QM As QuestionnaireModel
        Get
            Return _QM
        End Get
        Set(value As QuestionnaireModel)
            _QM = value
        End Set
    End Property

    ''' <summary>
    ''' Window position and size captured on Loaded, which Button2_Click restores later.
    ''' </summary>
    Dim rLeft As Double
    Dim rTop As Double
    Dim rWidth As Double
    Dim rHeight As Double

    Private Sub Window_DataContextChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

    End Sub

    ''' <summary>
    ''' Geometry is captured before the database check, so the restore button works even when
    ''' loading stops early. With no connection string or with enableDB false, a message is shown
    ''' and the grid stays empty.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        rLeft = Me.Left
        rTop = Me.Top
        rWidth = Me.ActualWidth
        rHeight = Me.ActualHeight

        If connectionstr = "" Or enableDB = False Then
            QCMsgBox("Enable DB management")
            Exit Sub
        End If


        reload()
    End Sub
    Private Sub TranslateForm()
    End Sub


    ''' <summary>
    ''' A stored value is kept only if it parses to 1 or 2. Otherwise the current culture decides
    ''' and the result is persisted. For example, stored "3" with culture "en" writes 1 and returns
    ''' 1, and any other culture gives 2.
    ''' </summary>
    Public Function GetLanguage() As Integer
        Dim stored As String = LocalSettings.LANGUAGE
        Dim lang As Integer
        lang = 0
        If Integer.TryParse(stored, lang) AndAlso (lang = 1 Or lang = 2) Then
            Return lang
        Else
            'if not in database, use the key in preferences as initialized 
            If Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower = "en" Then
                LocalSettings.LANGUAGE = 1
                Save()
                Return 1
            Else
                LocalSettings.LANGUAGE = 2
                Save()
                Return 2
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the window to the Normal state with the geometry recorded at load, then hides this
    ''' button.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click

        Me.WindowState = Windows.WindowState.Normal
        Me.Left = rLeft
        Me.Top = rTop
        Me.Width = rWidth
        Me.Height = rHeight

        Button2.Visibility = Visibility.Hidden

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub DataGridCell_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

    End Sub


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Acts on the selected row's QActionKey. Rows without a key reach the final Else and exit with
    ''' no message. Handled branches end with an "Executed" message that names the row's QAction
    ''' text.
    ''' </summary>
    Private Sub datagrid_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles datagrid.MouseDoubleClick

        If datagrid.SelectedItem Is Nothing Then Exit Sub
        Dim q As QuestionnaireProperties = CType(datagrid.SelectedItem, QuestionnaireProperties)

        If q.QActionKey = "LANG" Then
            Dim frm2 As New SelectQuestionnaireLanguageForm()
            frm2.ShowDialog()

            ' The language changes only if the dialog set newLanguage, but the rows are rebuilt
            ' either way.
            If Not IsNothing(frm2.newLanguage) Then _QM.LANGUAGE = frm2.newLanguage
            reload()

        ElseIf q.QActionKey = "QCTYPE" Then
            Dim frm2 As New ChangeQCtype(_QM)
            frm2.ShowDialog()

            ' The QC type and the rebuild change only when the dialog returned a selection, but
            ' the confirmation message is still shown.
            If Not IsNothing(frm2.SelectedQCType) Then


                _QM.QCTYPE = frm2.SelectedQCType
                reload()
            End If
        ElseIf q.QActionKey = "DELETE" Then
            ' Only the mode string changes here. If the answer is not Yes, the rows are rebuilt
            ' and the method exits before the confirmation message.
            Dim answer As MsgBoxResult = QCMsgBoxQ("This will mark the questionnaire/answer for deletion. After saving this record it cannot be edited anymore. Proceed?", "Delete", DisplayTypes.DisplayYesNo)
            If answer = MsgBoxResult.Yes Then
                _QM.QuestionnaireModeString = "DEL"
            End If
            reload()
            If answer <> MsgBoxResult.Yes Then Exit Sub
        ElseIf q.QActionKey = "RECOVER" Then
            ' Sets the mode string back to "QQ", so reload offers Delete again.
            Me.QM.QuestionnaireModeString = "QQ"
            reload()
        ElseIf q.QActionKey = "SOK" Then
            ' The target status comes from the QUESTION_OK_STATUS parameter, or "OK" if it is
            ' absent. It is applied to every question's StatusQuestion.
            Dim newStatus = DBLayer.ReadParameter("QUESTION_OK_STATUS", "OK")
            setSStatus(newStatus)
            reload()
        ElseIf q.QActionKey = "TOK" Then
            Dim newStatus = DBLayer.ReadParameter("QUESTION_OK_STATUS", "OK")

            setQStatus(newStatus)
            reload()
        ElseIf q.QActionKey = "NEWID" Then
            ' The new GUID lives only in the model until the save button writes it.
            _QM.QQGUID = Guid.NewGuid()


            reload()

        Else
            Exit Sub
        End If
        QCMsgBox("Executed: " + q.QAction, LogTypes.LogTypInformation)

    End Sub

    ''' <summary>
    ''' A new list is built and assigned on each call, so the grid always mirrors the current model.
    ''' The order of Add calls is the order of the rows on screen.
    ''' </summary>
    Private Sub reload()
        Dim rows As New List(Of QuestionnaireProperties)

        If _QM Is Nothing Then Exit Sub

        rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "Description", .QValue = _QM.Description, .QAction = ""})


        ' The Status row's action toggles: a model marked "DEL" offers Recover, and any other mode
        ' offers Delete.
        If _QM.QuestionnaireModeString = "DEL" Then
            rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "Status", .QValue = _QM.QuestionnaireModeString, .QAction = "Recover", .QActionKey = "RECOVER"})
        Else
            rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "Status", .QValue = _QM.QuestionnaireModeString, .QAction = "Delete", .QActionKey = "DELETE"})
        End If


        '   -	(Xid filled in. Zo niet), XNAME aangepast. 
        If Nz(_QM.XID, "") <> "" Then


            rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "Type", .QValue = "Answer", .QAction = ""})
            rows.Add(New QuestionnaireProperties With {.QChapter = "Sender", .QProperty = "Answer ID", .QValue = _QM.XID, .QAction = ""})
            rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "Survey name", .QValue = _QM.XNAME, .QAction = ""})
        Else
            rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "Type", .QValue = "Questionnaire", .QAction = ""})
        End If


        ' The QC type and Language rows get action keys only in EditMode. In other modes,
        ' double-clicking them does nothing.
        If _QM.QuestionnaireMode = QuestionnaireModel.ModeTypes.EditMode Then
            rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "QC type", .QValue = _QM.QCTYPE, .QAction = "Change", .QActionKey = "QCTYPE"})
        Else
            rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "QC type", .QValue = _QM.QCTYPE, .QAction = ""})
        End If

        ' A new GUID can be requested in any mode.
        rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "QQ GUID", .QValue = _QM.QQGUID.ToString, .QAction = "New ID", .QActionKey = "NEWID"})


        If _QM.QuestionnaireMode = QuestionnaireModel.ModeTypes.EditMode Then
            rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "Language", .QValue = _QM.LANGUAGE, .QAction = "Change", .QActionKey = "LANG"})
        Else
            rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "Language", .QValue = _QM.LANGUAGE, .QAction = ""})
        End If

        rows.Add(New QuestionnaireProperties With {.QChapter = "Header", .QProperty = "QC Version", .QValue = _QM.QCVERSION, .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Sender", .QProperty = "Name", .QValue = _QM.QQName, .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Sender", .QProperty = "Company", .QValue = _QM.QQCompany, .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Sender", .QProperty = "Email", .QValue = _QM.QQEmail, .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Sender", .QProperty = "Telphone", .QValue = _QM.QQTelphone, .QAction = ""})

        rows.Add(New QuestionnaireProperties With {.QChapter = "Sender", .QProperty = "Date/Time", .QValue = _QM.DateAndTime, .QAction = ""})

        rows.Add(New QuestionnaireProperties With {.QChapter = "Answerer", .QProperty = "LK", .QValue = _QM.QQALK, .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Answerer", .QProperty = "QQA GUID", .QValue = _QM.QQAGUID.ToString, .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Answerer", .QProperty = "Name", .QValue = _QM.QQAName, .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Answerer", .QProperty = "Company", .QValue = _QM.QQACompany, .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Answerer", .QProperty = "Email", .QValue = _QM.QQAEmail, .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Answerer", .QProperty = "Telphone", .QValue = _QM.QQATelphone, .QAction = ""})
        ' The status value used for the statistics rows. If the parameter is "APPROVED", rows for
        ' "APPROVED" and "not APPROVED" appear, the latter with action "Set APPROVED", plus an
        ' extra OK row. When the parameter is "OK", that extra row is omitted because it would
        ' duplicate the first.
        Dim newStatus = DBLayer.ReadParameter("QUESTION_OK_STATUS", "OK")

        rows.Add(New QuestionnaireProperties With {.QChapter = "Questions", .QProperty = "Question Status " + newStatus, .QValue = questionsStatisticS(newStatus, False), .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Questions", .QProperty = "Question Status not " + newStatus, .QValue = questionsStatisticS(newStatus, True), .QAction = "Set " + newStatus, .QActionKey = "SOK"})
        If newStatus <> "OK" Then rows.Add(New QuestionnaireProperties With {.QChapter = "Questions", .QProperty = "Question Status OK", .QValue = questionsStatisticS("OK", False), .QAction = ""})

        rows.Add(New QuestionnaireProperties With {.QChapter = "Questions", .QProperty = "Translation Status " + newStatus, .QValue = questionsStatisticQ(newStatus, False), .QAction = ""})
        rows.Add(New QuestionnaireProperties With {.QChapter = "Questions", .QProperty = "Translation Status not " + newStatus, .QValue = questionsStatisticQ(newStatus, True), .QAction = "Set " + newStatus, .QActionKey = "TOK"})
        If newStatus <> "OK" Then rows.Add(New QuestionnaireProperties With {.QChapter = "Questions", .QProperty = "Translation Status OK", .QValue = questionsStatisticQ("OK", False), .QAction = ""})


        datagrid.ItemsSource = rows


    End Sub

    ''' <summary>
    ''' Counts on each question's StatusQuestion field.
    ''' </summary>
    Private Function questionsStatisticS(Status As String, Optional invert As Boolean = False) As String

        Return questionsStatistic(Status, invert, "S")

    End Function
    ''' <summary>
    ''' Counts on each question's StatusLanguage field.
    ''' </summary>
    Private Function questionsStatisticQ(Status As String, Optional invert As Boolean = False) As String

        Return questionsStatistic(Status, invert, "Q")

    End Function


    ''' <summary>
    ''' Counts questions whose chosen field equals Status, or differs from it when invert is true. A
    ''' type other than "S" or "Q" counts nothing. A count of 0 gives translated "None", 1 gives "1
    ''' Question", and 3 gives "3" followed by translated " Questions".
    ''' </summary>
    Private Function questionsStatistic(Status As String, invert As Boolean, type As String) As String
        Dim count = 0
        For Each V In _QM.Questions
            If type = "S" Then
                If (V.StatusQuestion = Status And Not invert) Or (invert And V.StatusQuestion <> Status) Then count = count + 1
            ElseIf type = "Q" Then
                If (V.StatusLanguage = Status And Not invert) Or (invert And V.StatusLanguage <> Status) Then count = count + 1

            End If
        Next

        If count = 0 Then Return TranslateHelper.Translate("None")
        If count = 1 Then Return TranslateHelper.Translate("1 Question")
        If count > 1 Then Return CStr(count) + TranslateHelper.Translate(" Questions")
        Return "invalid"


    End Function
    ''' <summary>
    ''' Overwrites StatusQuestion on every question, whatever its current value.
    ''' </summary>
    Private Sub setSStatus(newStatus As String)
        For Each V In _QM.Questions
            V.StatusQuestion = newStatus
        Next

    End Sub
    ''' <summary>
    ''' Overwrites StatusLanguage on every question, whatever its current value.
    ''' </summary>
    Private Sub setQStatus(newStatus As String)
        For Each V In _QM.Questions
            V.StatusLanguage = newStatus
        Next

    End Sub

    ''' <summary>
    ''' Changes made through the row actions are kept only in memory until this point. The close
    ''' buttons discard them without saving.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        saveModelToDataBase(_QM, False, QuestionnaireModel.ModeTypes.EditMode)
        Me.Close()
    End Sub
End Class
