' A window that shows one question model for editing and writes changes back into it. On load it
' checks that database management is on, then SetGridDatasource fills the questionnaire grid, the
' question and theme fields, and the answers grid from the model held in qstM. The parameterised
' constructor stores that model before Loaded runs. Save and Adopt both go through adopt to copy
' the edited fields into the model; only Save also writes it to the database. Custom title-bar
' buttons minimise, maximise and restore the window using bounds saved in the
' rLeft/rTop/rWidth/rHeight fields, and the formatting buttons wrap the selected question text in
' bracket tags.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class QUESTIONNAIRE_details
    Inherits MahApps.Metro.Controls.MetroWindow
    ''' <summary>
    ''' The question being shown and edited; read by SetGridDatasource and written by adopt,
    ''' btnStatsOK_Click and btnAccept_Click.
    ''' </summary>
    Dim qstM As QuestionModel
    ''' <summary>
    ''' Holds 1 or 2 as returned by GetLanguage in the constructors, and is exposed through
    ''' ReadLanguage.
    ''' </summary>
    Dim selectedlanguage As Integer
    ''' <summary>
    ''' rLeft, rTop, rWidth and rHeight keep the window bounds captured by Button4 just before
    ''' maximising, so Button2 can put the window back.
    ''' </summary>
    Dim rLeft As Double
    Dim rTop As Double
    Dim rWidth As Double
    Dim rHeight As Double

    ''' <summary>
    ''' Looks up the title bar part of the MetroWindow template and paints it white, only when the
    ''' title bar is shown and the template actually has an element of that name.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Dim titleBar As UIElement = CType(MyBase.GetTemplateChild("PART_TitleBar"), UIElement)
        If ShowTitleBar And Not titleBar Is Nothing Then
            titleBar.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If
    End Sub

    Public Property ReadLanguage() As Integer
        Get
            Return selectedlanguage
        End Get
        Set(value As Integer)
            selectedlanguage = value
        End Set
    End Property

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Or evaluates both tests; if either fails the window closes before any field or grid is
        ' filled.
        If LocalSettings.connectionstr = "" Or LocalSettings.enableDB = False Then
            MainWindow.QCMsgBox("Enable DB management")
            Me.Close()
            Exit Sub
        End If
        TranslateForm()
        ' The combo gets its items before SetGridDatasource sets ComboType.Text, so that text can
        ' match one of the items.
        ComboType.ItemsSource = New ViewModels.ViewModelLocator().QuestionTypeList
        If Not datagrid Is Nothing Then
            SetGridDatasource()
        End If

        ' Clamps the designed size to the allowed maximum, e.g. a height of 900 with a maximum of
        ' 768 becomes 768, while a width below the maximum stays as it is.
        Dim maxSize As System.Drawing.Size = MainWindow.GetMaximumFormSize
        Me.Height = Math.Min(maxSize.Height, Me.Height)
        Me.Width = Math.Min(maxSize.Width, Me.Width)
        ' Internal id labels stay hidden until F12 is pressed (see KeyUpTrigger).
        lblQstID.Visibility = Windows.Visibility.Hidden
        lblThemeID.Visibility = Windows.Visibility.Hidden
        btnShowQuestionnaire.Visibility = Windows.Visibility.Hidden

        ' Same parameter lookup as btnStatsOK_Click, with "OK" as default, so the button caption
        ' names the value the button will set.
        Dim okstring As String = DBLayer.ReadParameter("QUESTION_OK_STATUS", "OK")
        btnStatsOK.Content = "Set: " & okstring

    End Sub

    ''' <summary>
    ''' Fills the grid with the list that loadQuestionnaires returns for qstM, then copies the model
    ''' into the controls; any exception is shown through QCMsgBox and controls not yet reached keep
    ''' their previous content. Also rerun by btnRefresh.
    ''' </summary>
    Private Sub SetGridDatasource()
        Try
            Dim qstns As List(Of FileName) = QuestionnaireSaveDB.loadQuestionnaires(qstM)
            Me.DataContext = qstns
            datagrid.ItemsSource = qstns
            lblQstID.Content = qstM.QuestionInternalId.ToString
            txtQstText.Text = qstM.QuestionText
            ' Theme holds an id; Nz turns Nothing into "", and a second QuestionModel built from
            ' that id and the question's language supplies the theme's text, while the raw id goes
            ' to the hidden lblThemeID.
            Dim theme As String = MainWindow.Nz(qstM.Theme, "")
            Dim themeQuestion As New QuestionModel(theme, qstM.QM_language)
            lblThemeID.Content = theme
            txtTheme.Text = themeQuestion.QuestionText
            ComboType.Text = qstM.BehaviourType_str
            txtLines.Text = qstM.nLines
            txtWidth.Text = qstM.nWidth
            txtLang.Text = MainWindow.Nz(qstM.QM_language.ToUpper, "")
            txtStatusQuestion.Text = qstM.StatusQuestion
            txtStatusLanguage.Text = qstM.StatusLanguage
            Dim colAsw As ObservableCollection(Of AnswerModel) = qstM.Answers
            GridAnswers.ItemsSource = colAsw
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Walks from the clicked element up to its row; a double click on a header or empty area finds
    ''' no row, clears the selection and shows a warning.
    ''' </summary>
    Private Sub datagrid_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles datagrid.MouseDoubleClick
        Dim cur_row As Microsoft.Windows.Controls.DataGridRow

        cur_row = TryCast(ItemsControl.ContainerFromElement(datagrid, TryCast(e.OriginalSource, DependencyObject)), Microsoft.Windows.Controls.DataGridRow)
        datagrid.SelectedItem = If(cur_row Is Nothing, Nothing, cur_row.Item)
        Try
            If datagrid.SelectedItem Is Nothing Then
                ' sometimes we click on the column
                MainWindow.QCMsgBox("you must choose one line!")
                Exit Sub
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub datagrid_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Only refreshes the grid items so their displayed values are re-read.
    ''' </summary>
    Private Sub TranslateForm()
        datagrid.Items.Refresh()
    End Sub

    ''' <summary>
    ''' A stored value of 1 or 2 is used as is; anything else is replaced from the current culture,
    ''' "en" giving 1 and every other language 2, and saved so later calls take the first branch.
    ''' Example: stored "3" with culture "de" returns 2 and stores 2.
    ''' </summary>
    Public Function GetLanguage() As Integer
        Dim val = LocalSettings.LANGUAGE
        Dim lang As Integer = 0
        If Integer.TryParse(val, lang) AndAlso (lang = 1 Or lang = 2) Then
            Return lang
        ElseIf System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower = "en" Then
            LocalSettings.LANGUAGE = 1
            LocalSettings.Save()
            Return 1
        Else
            LocalSettings.LANGUAGE = 2
            LocalSettings.Save()
            Return 2
        End If
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Me.WindowState = WindowState.Minimized
    End Sub

    ''' <summary>
    ''' Sets Normal state first so the saved Left and Top are applied to a non-maximised window,
    ''' then swaps the buttons back.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        Me.WindowState = WindowState.Normal
        Me.Left = Me.rLeft
        Me.Top = Me.rTop
        Me.RenderSize = New Size(Me.rWidth, Me.rHeight)
        Button2.Visibility = Windows.Visibility.Hidden
        Button4.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Captures position and actual size before maximising; only one of Button4/Button2 is visible
    ''' at a time.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button4.Click
        Me.rLeft = Me.Left
        Me.rTop = Me.Top
        Me.rWidth = Me.ActualWidth
        Me.rHeight = Me.ActualHeight
        Button4.Visibility = Windows.Visibility.Hidden
        Button2.Visibility = Windows.Visibility.Visible
        Me.WindowState = WindowState.Maximized
    End Sub

    Public Sub New()

        MyBase.New()

        ' The language is settled before InitializeComponent builds the controls.
        selectedlanguage = GetLanguage()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal qstMi As QuestionModel)
        MyBase.New()

        selectedlanguage = GetLanguage()
        ' This call is required by the designer.
        InitializeComponent()
        ' Stored after the controls exist but before Loaded, which is when SetGridDatasource first
        ' reads it.
        qstM = qstMi
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub ComboBox_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Only checks that a grid row is selected and warns when none is.
    ''' </summary>
    Private Sub btnDetails_Click()
        If Me.datagrid.SelectedItem Is Nothing Then
            MessageBox.Show("Please choose a line")
            Exit Sub
        End If

    End Sub

    Private Sub datagrid_Sorting()

    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnRefresh.Click
        SetGridDatasource()
    End Sub

    ''' <summary>
    ''' Maps the selected question type to three visibility flags: choice types (MultiChoice,
    ''' SingleChoice) show the answers grid and option box; Chapter, Enumeration, InfoText and
    ''' FlatText show both lines and width; DateField and FlatTextNumeric show width only; YesNo and
    ''' any unlisted type hide all three. Example: DateField shows lblWidth/txtWidth and hides the
    ''' lines and answer controls. Hidden keeps the layout space of the controls.
    ''' </summary>
    Private Sub ComboBoxType_SelectionChanged()
        Dim ckhaswidth As Boolean = False
        Dim cksalines As Boolean = False
        Dim ckschoice As Boolean = False
        Select Case ComboType.SelectedValue
            Case QuestionType.Chapter
                ckschoice = False
                cksalines = True
                ckhaswidth = True

            Case QuestionType.Enumeration
                ckschoice = False
                cksalines = True
                ckhaswidth = True

            Case QuestionType.InfoText
                ckschoice = False
                cksalines = True
                ckhaswidth = True

            Case QuestionType.DateField
                ckschoice = False
                ckhaswidth = True

            Case QuestionType.FlatText
                ckschoice = False
                cksalines = True
                ckhaswidth = True

            Case QuestionType.FlatTextNumeric
                ckschoice = False
                ckhaswidth = True

            Case QuestionType.YesNo
                ckschoice = False

            Case QuestionType.MultiChoice
                ckschoice = True

            Case QuestionType.SingleChoice
                ckschoice = True

        End Select
        If ckschoice Then
            GridAnswers.Visibility = Windows.Visibility.Visible
            lblOptions.Visibility = Windows.Visibility.Visible
            txtboxOption.Visibility = Windows.Visibility.Visible
        Else
            GridAnswers.Visibility = Windows.Visibility.Hidden
            lblOptions.Visibility = Windows.Visibility.Hidden
            txtboxOption.Visibility = Windows.Visibility.Hidden
        End If
        If cksalines Then
            lblLines.Visibility = Windows.Visibility.Visible
            txtLines.Visibility = Windows.Visibility.Visible
        Else
            lblLines.Visibility = Windows.Visibility.Hidden
            txtLines.Visibility = Windows.Visibility.Hidden
        End If
        If ckhaswidth Then
            lblWidth.Visibility = Windows.Visibility.Visible
            txtWidth.Visibility = Windows.Visibility.Visible
        Else
            lblWidth.Visibility = Windows.Visibility.Hidden
            txtWidth.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

    Private Sub btnShowQuestionnaire_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnShowQuestionnaire.Click
        btnDetails_Click()
    End Sub

    Private Sub datagrid_KeyUp()

    End Sub

    ''' <summary>
    ''' F12 reveals the first grid column and the two id labels; nothing in this window hides them
    ''' again.
    ''' </summary>
    Private Sub KeyUpTrigger(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        If e.Key = Key.F12 Then
            datagrid.Columns(0).Visibility = Windows.Visibility.Visible
            lblQstID.Visibility = Windows.Visibility.Visible
            lblThemeID.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the controls into the model in this order; CInt on text that is not a number throws
    ''' before later fields are copied. The TextChanged handlers reset bad text to "0", and a
    ''' decimal such as "2.5" passes their check and is rounded by CInt to 2.
    ''' </summary>
    Private Sub adopt()
        qstM.nLines = CInt(txtLines.Text)
        qstM.nWidth = CInt(txtWidth.Text)
        qstM.QuestionText = txtQstText.Text
        qstM.BehaviourType_str = ComboType.Text
        qstM.StatusQuestion = txtStatusQuestion.Text
        qstM.StatusLanguage = txtStatusLanguage.Text
    End Sub
    ''' <summary>
    ''' Copies the edits, writes the model through SaveQuestionDB, then closes.
    ''' </summary>
    Private Sub btnSave_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnSave.Click
        adopt()
        qstM.SaveQuestionDB()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Keeps the edits in the model only; nothing is written to the database here.
    ''' </summary>
    Private Sub btnAdopt_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnAdopt.Click
        adopt()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Wraps the selection in [b] tags; with no selection an empty tag pair is inserted at the
    ''' caret. The caret then moves to the end of the whole text, not just past the tag.
    ''' </summary>
    Private Sub btnBold_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnBold.Click
        txtQstText.TextWrapping = Windows.TextWrapping.Wrap
        txtQstText.SelectedText = "[b]" + txtQstText.SelectedText + "[/b]"
        txtQstText.CaretIndex = txtQstText.Text.Length
    End Sub

    Private Sub btnBR_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnBR.Click
        txtQstText.TextWrapping = Windows.TextWrapping.Wrap
        ' Unlike the other buttons, [br] is only appended after the selection, with no opening
        ' tag.
        txtQstText.SelectedText = "" + txtQstText.SelectedText + "[br]"
        txtQstText.CaretIndex = txtQstText.Text.Length
    End Sub

    Private Sub btnItalics_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnItalics.Click
        txtQstText.TextWrapping = Windows.TextWrapping.Wrap
        txtQstText.SelectedText = "[i]" + txtQstText.SelectedText + "[/i]"
        txtQstText.CaretIndex = txtQstText.Text.Length
    End Sub

    Private Sub btnUnder_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnUnder.Click
        txtQstText.TextWrapping = Windows.TextWrapping.Wrap
        txtQstText.SelectedText = "[u]" + txtQstText.SelectedText + "[/u]"
        txtQstText.CaretIndex = txtQstText.Text.Length
    End Sub

    Private Sub btnLink_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnLink.Click
        txtQstText.TextWrapping = Windows.TextWrapping.Wrap
        ' Wraps the selection in a link tag with a fixed target.
        txtQstText.SelectedText = "[a href=www.velrifen.example]" + txtQstText.SelectedText + "[/a]"
        txtQstText.CaretIndex = txtQstText.Text.Length
    End Sub

    ''' <summary>
    ''' Sets both statuses to the configured OK value and mirrors them in the text boxes; they reach
    ''' the database only through Save.
    ''' </summary>
    Private Sub btnStatsOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnStatsOK.Click
        Dim okstring As String = DBLayer.ReadParameter("QUESTION_OK_STATUS", "OK")
        qstM.StatusLanguage = okstring
        qstM.StatusQuestion = okstring
        txtStatusQuestion.Text = qstM.StatusQuestion
        txtStatusLanguage.Text = qstM.StatusLanguage
    End Sub

    Private Sub btnAccept_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnAccept.Click
        ' On Yes, OldQuestionText and QuestionText both get the edited text, so the two match; on
        ' No the model is left unchanged.
        Dim res As MsgBoxResult = MainWindow.QCMsgBoxQ("Accept the change of the original text without assigning a new ID", "Text Change", MainWindow.DisplayTypes.DisplayYesNo)
        If res = MsgBoxResult.Yes Then
            qstM.OldQuestionText = txtQstText.Text
            qstM.QuestionText = txtQstText.Text
        End If
    End Sub

    Private Sub txtLines_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles txtLines.TextChanged
        Try
            ' CDbl throws on empty or non-numeric text and the catch resets it to "0"; values over
            ' 40 are clamped. Setting Text raises this handler again, which then passes. Example:
            ' "55" warns and becomes "40"; clearing the box gives "0".
            If CDbl(txtLines.Text) > 40 Then
                MainWindow.QCMsgBox("Maximum 40 lines", MainWindow.LogTypes.LogTypWarning)
                txtLines.Text = "40"
            End If
        Catch ex As Exception
            txtLines.Text = "0"
        End Try
    End Sub

    Private Sub txtWidth_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtWidth.TextChanged
        Try
            ' Same rule as txtLines with a limit of 100: "150" warns and becomes "100", and
            ' non-numeric text becomes "0".
            If CDbl(txtWidth.Text) > 100 Then
                MainWindow.QCMsgBox("Maximum width 100 ", MainWindow.LogTypes.LogTypWarning)
                txtWidth.Text = "100"
            End If
        Catch ex As Exception
            txtWidth.Text = "0"
        End Try

    End Sub


End Class
