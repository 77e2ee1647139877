' A MahApps Metro window that shows one survey's header fields and the partners assigned to it in
' a data grid, and lets the user add, remove, mail and inspect those assignments. The Survey
' property has to be set before the window loads, because Window_Loaded copies its fields into the
' controls and then calls SetGridDatasource(True), which puts the partner assignments into
' DataContext and binds the grid to them. SetColoredBar reads that same DataContext collection to
' count row statuses, draw the colored bar and derive the overall survey status. It runs again
' after cell edits, drag feedback, status changes and refreshes. Handlers that change the database
' reload DataContext through SetGridDatasource(True), and SavePartner writes the header and each
' row's status back.
Imports System.Globalization
Imports System.IO
Imports velrifen.ws
Imports System.Windows
Imports Microsoft.Windows.Controls
Imports Microsoft.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Drawing.Printing

Public Class SurveyDetails
    Inherits MahApps.Metro.Controls.MetroWindow
    ''' <summary>
    ''' Anchor passed to FormActivation when F1 opens the help page.
    ''' </summary>
    Dim helpflag As String = "#surveydetails"
    ''' <summary>
    ''' Set during field initialization, so it is always 1 or 2 at construction. GetLanguage may
    ''' also save settings at this point. The value is later passed to checkCompanyAndName,
    ''' m_CreatePDF and the help call.
    ''' </summary>
    Dim selectedlanguage As Integer = GetLanguage()

    ''' <summary>
    ''' Runs once the control template is applied. The title bar part is painted white only when
    ''' ShowTitleBar is true and the template actually contains PART_TitleBar.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Dim titleBar As UIElement = DirectCast(GetTemplateChild("PART_TitleBar"), UIElement)
        If ShowTitleBar And titleBar IsNot Nothing Then
            titleBar.SetValue(System.Windows.Controls.Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If
    End Sub

    Private _survey As SurveyModel
    ''' <summary>
    ''' Plain backing-field property. Window_Loaded stops when it is Nothing, and most handlers
    ''' below dereference it without checking.
    ''' </summary>
    Public Property Survey() As SurveyModel
        Get
            Return _survey
        End Get
        Set(ByVal value As SurveyModel)
            _survey = value
        End Set
    End Property
    ''' <summary>
    ''' Changing this value after load changes the language used for later PDF export, help and
    ''' company/name checks.
    ''' </summary>
    Public Property ReadLanguage() As Integer
        Get
            Return selectedlanguage
        End Get
        Set(ByVal value As Integer)
            selectedlanguage = value
        End Set
    End Property

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' When no connection string is set or DB use is off, the method leaves here. In that case
        ' the grid, the combobox and the size clamp are all skipped.
        If LocalSettings.connectionstr = "" Or LocalSettings.enableDB = False Then
            MsgBox("Enable DB management")
            Return
        End If

        MainWindow.LogEntry("Open: Survey Details", MainWindow.LogTypes.LogTypInformation, "-", "SurveyDetails", "FORM")

        ' hide detailed fields
        lbl_partnerId.Visibility = Visibility.Hidden
        ' The ID label and box stay hidden until the description box is double-clicked.
        TextBoxID.Visibility = Visibility.Hidden

        ' fill the comboboxes
        ' load the status list
        Dim slist As System.Collections.ObjectModel.ObservableCollection(Of SurveyStatusModel) = SurveySaveDB.loadStatusList()
        For Each s In slist
            ComboBoxSurveyStatus.Items.Add(s)
        Next

        Try
            ' Return leaves the whole Sub, not just the Try block. The size clamp and the colored
            ' bar below are therefore skipped when no survey was given.
            If Survey Is Nothing Then Return
            TextBoxID.Text = Survey.SurveyId
            TextBoxDescription.Text = Survey.SurveyText
            TextBoxQuestionnaire.Text = Survey.SurveyQQdescription
            ComboBoxSurveyStatus.Text = Survey.SurveyStatus
            TextBoxBeginDate.Text = Survey.SurveyBeginDate.ToString
            TextBoxEndDate.Text = Survey.SurveyEndDate.ToString
            TextBoxComment.Text = Survey.SurveyComment
            Me.Title = "Survey: " & Survey.SurveyText

            TranslateForm()
            If datagrid IsNot Nothing Then
                ' This reloads DataContext with the survey's partner assignments. The type check
                ' at the end of this method relies on that collection.
                SetGridDatasource(True)
            End If
        Catch ex As Exception
            ' Any failure while filling the fields is reported, and execution then continues with
            ' the sizing below.
            MainWindow.QCMsgBox(ex, True)
        End Try


        Dim maxsize As System.Drawing.Size = MainWindow.GetMaximumFormSize()

        ' Each dimension is clamped on its own. For example, a 1200x900 window with a 1024x768
        ' maximum becomes 1024x768, while an 800x900 window becomes 800x768.
        Me.Height = Math.Min(maxsize.Height, Me.Height)
        Me.Width = Math.Min(maxsize.Width, Me.Width)
        ' GetType equality matches this exact collection type only. A Partners collection set by
        ' SetDataContext does not drive the bar.
        If IsNothing(Me.DataContext) = False AndAlso Me.DataContext.GetType() = GetType(System.Collections.ObjectModel.ObservableCollection(Of SurveyPartnersModel)) Then
            SetColoredBar(Me.DataContext)
        End If
    End Sub

    ''' <summary>
    ''' Counts the rows per status, builds one bar part per status that occurs, updates the bar, and
    ''' then derives the overall survey status shown in the combobox.
    ''' </summary>
    Private Sub SetColoredBar(ByVal pSurveys As System.Collections.ObjectModel.ObservableCollection(Of SurveyPartnersModel))
        Dim INPREPARATION As Integer = 0
        Dim CREATED As Integer = 0
        Dim SENT As Integer = 0
        Dim RECEIVED As Integer = 0
        Dim PASSED As Integer = 0
        Dim FAILED As Integer = 0
        Dim CLOSED As Integer = 0

        For i As Integer = 0 To pSurveys.Count - 1
            If pSurveys.Item(i).slstatus <> "PASSED" Then
                Dim answerlist As System.Collections.ObjectModel.ObservableCollection(Of AnswerHeader)
                answerlist = AnswerHeader.loadAnswers(pSurveys.Item(i).QQGUID)
                For Each a As AnswerHeader In answerlist
                Next
            End If
            ' Status strings are compared exactly. Any other value, such as lowercase text or an
            ' empty string, is counted nowhere, and this also keeps every all-rows test below
            ' false.
            Select Case pSurveys.Item(i).slstatus
                Case "OPEN"
                    ' Rows with status OPEN are counted here and shown as the OPEN part.
                    INPREPARATION = INPREPARATION + 1
                Case "CREATED"
                    CREATED = CREATED + 1
                Case "SENT"
                    SENT = SENT + 1
                Case "RECEIVED"
                    RECEIVED = RECEIVED + 1
                Case "PASSED"
                    PASSED = PASSED + 1
                Case "FAILED"
                    FAILED = FAILED + 1
                Case "CLOSED"
                    CLOSED = CLOSED + 1
            End Select
        Next
        ' Parts are added in a fixed order (OPEN, CREATED, SENT, RECEIVED, PASSED, FAILED,
        ' CLOSED), and statuses with a zero count are left out. For example, 3 SENT and 1 PASSED
        ' produce two parts: white with amount 3 and green with amount 1.
        Dim cplist As New List(Of CustomControls.ColoredBar.ColorPart)
        Dim cp As CustomControls.ColoredBar.ColorPart
        If INPREPARATION > 0 Then
            cp = New CustomControls.ColoredBar.ColorPart
            cp.Name = "OPEN"
            cp.TooltipTitle = "OPEN"
            cp.Amount = INPREPARATION
            cp.Backbrush = Brushes.Black
            cplist.Add(cp)
        End If
        If CREATED > 0 Then
            cp = New CustomControls.ColoredBar.ColorPart
            cp.Name = "CREATED"
            cp.TooltipTitle = "CREATED"
            cp.Amount = CREATED
            cp.Backbrush = Brushes.Gray
            cplist.Add(cp)
        End If

        If SENT > 0 Then
            cp = New CustomControls.ColoredBar.ColorPart
            cp.Name = "SENT"
            cp.TooltipTitle = "SENT"
            cp.Amount = SENT
            cp.Backbrush = Brushes.White
            cplist.Add(cp)
        End If
        If RECEIVED > 0 Then
            cp = New CustomControls.ColoredBar.ColorPart
            cp.Name = "RECEIVED"
            cp.TooltipTitle = "RECEIVED"
            cp.Amount = RECEIVED
            cp.Backbrush = Brushes.Yellow
            cplist.Add(cp)
        End If
        If PASSED > 0 Then
            cp = New CustomControls.ColoredBar.ColorPart
            cp.Name = "PASSED"
            cp.TooltipTitle = "PASSED"
            cp.Amount = PASSED
            cp.Backbrush = Brushes.Green
            cplist.Add(cp)
        End If
        If FAILED > 0 Then

            cp = New CustomControls.ColoredBar.ColorPart
            cp.Name = "FAILED"
            cp.TooltipTitle = "FAILED"
            cp.Amount = FAILED
            cp.Backbrush = Brushes.Red
            cplist.Add(cp)
        End If
        If CLOSED > 0 Then
            cp = New CustomControls.ColoredBar.ColorPart
            cp.Name = "CLOSED"
            cp.TooltipTitle = "CLOSED"
            cp.Amount = CLOSED
            cp.Backbrush = Brushes.Black
            cplist.Add(cp)
        End If
        ' When nothing was counted, the bar is not updated and keeps its previous parts.
        If cplist.Count > 0 Then
            Me.ColoredBar1.Update(cplist)
        End If
        ' These tests run in order, and each later match overwrites the earlier one. For example,
        ' 2 PASSED plus 1 FAILED out of 3 rows gives APPROVED. A mix such as 2 SENT and 1 RECEIVED
        ' matches none of them, so the combobox keeps its current text. An empty collection
        ' matches all five tests, so CLOSED is the result.
        If CREATED + INPREPARATION = pSurveys.Count Then
            'All surveys have status created
            ComboBoxSurveyStatus.Text = "CREATED"
        End If
        If SENT = pSurveys.Count Then
            'All surveys have been sent
            ComboBoxSurveyStatus.Text = "SENT"
        End If

        If RECEIVED = pSurveys.Count Then
            'All surveys have been received
            ComboBoxSurveyStatus.Text = "RECEIVED"
        End If
        If PASSED + FAILED = pSurveys.Count Then
            'All surveys are interpreted (passed or failed)
            ComboBoxSurveyStatus.Text = "APPROVED"
        End If
        If CLOSED = pSurveys.Count Then
            'All surveys are closed
            ComboBoxSurveyStatus.Text = "CLOSED"
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the grid to the current DataContext without going to the database.
    ''' </summary>
    Private Sub SetGridDatasource()
        SetGridDatasource(False)
    End Sub

    ''' <summary>
    ''' With firstLoad set, the assignments for the survey are read again into DataContext, with
    ''' sStatus passed through to the loader. Otherwise only the existing DataContext is bound. In
    ''' both cases, the DirectCast requires DataContext to be a SurveyPartnersModel collection.
    ''' </summary>
    Private Sub SetGridDatasource(ByVal firstLoad As Boolean, Optional ByVal sStatus As String = "")

        If firstLoad Then
            Me.DataContext = (SurveyPartnersModel.loadSPartner_sid(Survey.SurveyId, False, sStatus))
        End If

        Dim data = DirectCast(Me.DataContext, System.Collections.ObjectModel.ObservableCollection(Of SurveyPartnersModel))
        datagrid.ItemsSource = data
    End Sub

    ''' <summary>
    ''' When the requested row has no container, the layout is forced and the row is scrolled into
    ''' view before the second lookup. This throws when index is outside the grid's items.
    ''' </summary>
    Public Function GetRow(ByVal index As Integer) As DataGridRow
        Dim row As DataGridRow = DirectCast((datagrid.ItemContainerGenerator.ContainerFromIndex(index)), DataGridRow)
        If row Is Nothing Then
            datagrid.UpdateLayout()
            datagrid.ScrollIntoView(datagrid.Items(index))
            row = DirectCast((datagrid.ItemContainerGenerator.ContainerFromIndex(index)), DataGridRow)
        End If
        Return row
    End Function


    ''' <summary>
    ''' GiveFeedback is raised repeatedly during a drag, and each time the bar and the derived
    ''' status are recomputed.
    ''' </summary>
    Private Sub datagrid_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.GiveFeedbackEventArgs) Handles datagrid.GiveFeedback

        SetColoredBar(Me.DataContext)
    End Sub


    ''' <summary>
    ''' Descends along the first child at each level until a DataGridCellsPresenter is found. This
    ''' depends on the row's visual tree having the presenter on its first-child chain.
    ''' </summary>
    Public Function GetCellsPresenter(parent As Visual) As Visual

        Dim cou As Integer = VisualTreeHelper.GetChildrenCount(parent)
        Dim child As Visual = DirectCast(VisualTreeHelper.GetChild(parent, 0), Visual)

        If TypeOf child Is DataGridCellsPresenter Then
            Return child
        Else
            Return GetCellsPresenter(child)
        End If
    End Function


    ''' <summary>
    ''' Gets the row container, then its cells presenter, then the cell at the column index. When
    ''' the cell has not been generated, the row and column are scrolled into view and the lookup is
    ''' tried once more. Nothing is returned when no row container exists.
    ''' </summary>
    Public Function GetCell(ByVal row As Integer, ByVal column As Integer) As DataGridCell
        Dim rowContainer = GetRow(row)
        If rowContainer IsNot Nothing Then
            Dim presenter = DirectCast(GetCellsPresenter(rowContainer), DataGridCellsPresenter)
            Dim cell = DirectCast((presenter.ItemContainerGenerator.ContainerFromIndex(column)), DataGridCell)
            If cell Is Nothing Then
                datagrid.ScrollIntoView(rowContainer, datagrid.Columns(column))
                cell = DirectCast((presenter.ItemContainerGenerator.ContainerFromIndex(column)), DataGridCell)
                Return cell
            End If
            Return cell
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns Nothing when the cell info is invalid, when the column has generated no content for
    ''' the item, or when the content's parent is not a DataGridCell.
    ''' </summary>
    Public Shared Function GetDataGridCell(ByVal cellInfo As DataGridCellInfo) As DataGridCell
        If cellInfo.IsValid = False Then
            Return Nothing
        End If
        Dim cellContent = cellInfo.Column.GetCellContent(cellInfo.Item)
        If cellContent Is Nothing Then
            Return Nothing
        End If
        Return TryCast(cellContent.Parent, DataGridCell)
    End Function

    ''' <summary>
    ''' Focus goes back to the grid before the bar and the derived status are recounted.
    ''' </summary>
    Private Sub datagrid_CellEditEnding(ByVal sender As Object, ByVal e As DataGridCellEditEndingEventArgs) Handles datagrid.CellEditEnding
        datagrid.Focus()

        SetColoredBar(Me.DataContext)
    End Sub

    Private Sub ComboBox_SelectionChanged()
    End Sub
    ''' <summary>
    ''' A DataContext of this type is not picked up by the type check in Window_Loaded.
    ''' </summary>
    Private Sub SetDataContext(ByVal partners As System.Collections.ObjectModel.ObservableCollection(Of Partners))
        Me.DataContext = partners
    End Sub

    Private Sub q_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Only refreshes the grid items, so that their bindings and templates are evaluated again.
    ''' </summary>
    Private Sub TranslateForm()
        datagrid.Items.Refresh()
    End Sub

    ''' <summary>
    ''' Uses the stored setting when it parses to 1 or 2. Otherwise it falls back to the current
    ''' culture and saves the result: English gives 1 and any other language gives 2. For example, a
    ''' stored value of 3 on a German system becomes 2 and is saved.
    ''' </summary>
    Public Function GetLanguage() As Integer
        Dim iLanguage As Integer
        If Integer.TryParse(LocalSettings.LANGUAGE, iLanguage) Then
            If iLanguage = 1 Or iLanguage = 2 Then Return iLanguage
        End If

        ' for whatever reason load() did not load the settings - recover from error
        If CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower() = "en" Then
            LocalSettings.LANGUAGE = 1
            LocalSettings.Save()
            Return 1
        Else
            LocalSettings.LANGUAGE = 2
            LocalSettings.Save()
            Return 2
        End If
    End Function


    Private Sub Partners_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        Return
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Me.WindowState = Windows.WindowState.Minimized
    End Sub

    ''' <summary>
    ''' Window bounds captured by Button4 before maximizing and restored by Button2. They are all
    ''' zero until Button4 has been clicked.
    ''' </summary>
    Private rLeft As Double
    Private rTop As Double
    Private rWidth As Double
    Private rHeight As Double

    ''' <summary>
    ''' The window is set back to Normal first, so that the restored position and size take effect
    ''' on a normal window. The buttons are then swapped so that only the maximize button shows.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        Me.WindowState = Windows.WindowState.Normal

        Me.Left = rLeft
        Me.Top = rTop
        Me.RenderSize = New Size(rWidth, rHeight)

        Button2.Visibility = Visibility.Collapsed
        Button4.Visibility = Visibility.Visible

    End Sub

    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' ActualWidth and ActualHeight are read before maximizing, because afterwards they would
    ''' return the maximized size.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As RoutedEventArgs) Handles Button4.Click
        rLeft = Me.Left
        rTop = Me.Top
        rWidth = Me.ActualWidth
        rHeight = Me.ActualHeight

        Button4.Visibility = Visibility.Collapsed
        Button2.Visibility = Visibility.Visible
        Me.WindowState = Windows.WindowState.Maximized
    End Sub

    ''' <summary>
    ''' Single-click handler for cells. It focuses and selects the clicked cell, but does not start
    ''' editing itself.
    ''' </summary>
    Private Sub DataGridCell_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

        Dim cell As DataGridCell = DirectCast(sender, DataGridCell)
        Me.openCellForEdit(cell)


    End Sub

    Private Sub openCellForEdit(cell As DataGridCell)
        ' Applies only to a cell that exists, is not already editing and is not read-only.
        If cell Is Nothing = False AndAlso cell.IsEditing = False AndAlso cell.IsReadOnly = False Then
            If cell.IsFocused = False Then
                cell.Focus()
            End If

            Dim parentGrid As DataGrid = Me.FindVisualParent(Of DataGrid)(cell)

            If parentGrid Is Nothing = False Then
                ' Depending on the grid's selection unit, either the cell itself or its whole row
                ' is marked selected.
                If parentGrid.SelectionUnit <> DataGridSelectionUnit.FullRow Then
                    If cell.IsSelected = False Then

                        cell.IsSelected = True
                    End If
                Else
                    Dim row As DataGridRow = Me.FindVisualParent(Of DataGridRow)(cell)

                    If row Is Nothing = False AndAlso row.IsSelected = False Then

                        row.IsSelected = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts with the element itself and walks up the visual tree. It returns Nothing at the root,
    ''' or as soon as a parent is not a UIElement.
    ''' </summary>
    Private Shared Function FindVisualParent(Of T As UIElement)(ByVal element As UIElement) As T
        Dim parent As UIElement = element

        While parent IsNot Nothing
            Dim correctlyTyped As T = TryCast(parent, T)

            If correctlyTyped IsNot Nothing Then
                Return correctlyTyped
            End If

            parent = TryCast(VisualTreeHelper.GetParent(parent), UIElement)
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' Depth-first search over visual children. With an empty name, it returns the first descendant
    ''' of type T. With a name, it returns the first T whose Name matches and keeps searching below
    ''' any T that does not match. Children that are not of type T are always searched recursively.
    ''' </summary>
    Public Shared Function FindChild(Of T As DependencyObject)(ByVal parent As DependencyObject, ByVal childName As String) As T
        ' Confirm parent is valid
        If parent Is Nothing Then
            Return Nothing
        End If

        Dim foundChild As T = Nothing
        Dim childrenCount As Integer = VisualTreeHelper.GetChildrenCount(parent)
        For i As Integer = 0 To childrenCount - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)

            Dim childType = TryCast(child, T)

            If childType Is Nothing Then
                foundChild = FindChild(Of T)(child, childName)

                ' If the child is found, break so we do not overwrite the found child.
                If foundChild IsNot Nothing Then
                    Exit For
                End If
            ElseIf Not String.IsNullOrEmpty(childName) Then
                Dim frameworkElement = TryCast(child, FrameworkElement)
                ' If the child's name is set for search
                If frameworkElement IsNot Nothing AndAlso frameworkElement.Name = childName Then
                    ' if the child's name is of the request name
                    foundChild = DirectCast(child, T)
                    Exit For
                Else
                    ' The child is not of the request child type child
                    foundChild = FindChild(Of T)(child, childName)
                    If foundChild IsNot Nothing Then
                        Exit For
                    End If
                End If
            Else
                ' child element found.
                foundChild = DirectCast(child, T)
                Exit For
            End If
        Next

        Return foundChild
    End Function

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Deletes the selected assignment by survey id and partner id, then reloads from the database.
    ''' The selected item must be a SurveyPartnersModel.
    ''' </summary>
    Private Sub btnDelete_Click()
        If datagrid.SelectedItem Is Nothing Then
            MainWindow.QCMsgBox("Please choose a partner ")
        Else
            Dim selectedPartner = DirectCast(datagrid.SelectedItem, SurveyPartnersModel)
            PartnersSurveysSaveDB.SurveyPartnerDeleteDB(_survey.SurveyId.ToString(), selectedPartner.PartnerId.ToString())
            SetGridDatasource(True)
            datagrid.Items.Refresh()
            datagrid.UpdateLayout()
            Me.UpdateLayout()
        End If
    End Sub

    ''' <summary>
    ''' Opens the partner picker modally with the survey's id and text. When a partner was chosen,
    ''' it writes a new assignment and reloads the grid. Errors are shown in a plain message box.
    ''' </summary>
    Private Sub btnInsert_Click()
        ' to insert data in db
        Try
            Dim partnerswindow = New PartnersList()
            Dim pmodel = DirectCast(datagrid.SelectedItem, PartnersModel)
            partnerswindow.CurrentSID = _survey.SurveyId
            partnerswindow.SurveyText = _survey.SurveyText
            partnerswindow.ShowDialog()

            ' An empty or missing SelectedPID means that no partner was chosen, so nothing is
            ' written.
            If partnerswindow.SelectedPID IsNot Nothing AndAlso partnerswindow.SelectedPID <> "" Then
                Dim assignment As PartnersSurveyModel = New PartnersSurveyModel()
                'the GUID ist stored with the PID in the database
                assignment.Survey = _survey
                ' The partner model carries only the id, together with the status and comment from
                ' the picker.
                assignment.Partner = New PartnersModel()

                assignment.Partner.PartnerId = partnerswindow.SelectedPID             ' Set only the partnerid, this is used for the selection
                assignment.Status = partnerswindow.status
                assignment.Comment = partnerswindow.Comment

                PartnersSurveyDBDataParser.SurveyPartnerToDB(assignment)
                SetGridDatasource(True)
                datagrid.Items.Refresh()
                datagrid.UpdateLayout()
                Me.UpdateLayout()

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the assigned-surveys window non-modally for the selected row. Without a selection,
    ''' only a message is shown.
    ''' </summary>
    Private Sub btnDetails_Click()

        ' open Survey details window
        Try
            Dim as_window = New AssignedSurveys()

            If datagrid.SelectedItem Is Nothing Then
                MainWindow.QCMsgBox("Please choose a partner ")
                Return
            End If

            Dim partner = DirectCast(datagrid.SelectedItem, PartnersModel)
            as_window.Partner = partner
            as_window.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub btnAssignSurvey_Click(sender As Object, e As RoutedEventArgs)
        'deleted
    End Sub

    Private Sub btnMail_Click_1(sender As Object, e As RoutedEventArgs) Handles btnMail.Click
        btnMail_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Exits before any work when checkCompanyAndName returns False. Otherwise it loads the
    ''' survey's questionnaire, fills in the sender details from the settings and the recipient
    ''' details from the selected row, exports a PDF, mails it, and marks the row SENT only when
    ''' sending succeeded.
    ''' </summary>
    Private Sub btnMail_Click(sender As Object, e As RoutedEventArgs)
        Dim dgp As DataGrid = datagrid
        If QuestionnaireSave.checkCompanyAndName(selectedlanguage) = False Then
            Exit Sub
        End If
        Try
            Dim qm As QuestionnaireModel = Nothing
            If (IsNothing(dgp) = False) AndAlso IsNothing(dgp.SelectedItem) = False Then
                Dim spqm As SurveyPartnersModel = dgp.SelectedItem

                qm = QuestionnaireSaveDB.LoadQuestionnair(Survey.SurveySQLId)
                If IsNothing([qm]) = False Then
                    qm.QQCompany = LocalSettings.company
                    qm.QQName = LocalSettings.username
                    qm.QQEmail = LocalSettings.email
                    qm.QQTelphone = LocalSettings.telephone
                    ' The row's QQGUID has to parse as a GUID. If it does not, the outer Catch
                    ' reports the exception.
                    qm.QQGUID = Guid.Parse(spqm.QQGUID)

                    qm.QQAPartnerTitle = spqm.PartnerTitle
                    qm.QQACompany = spqm.partner.PartnerCompany
                    qm.QQAName = spqm.partner.PartnerName
                    qm.QQAEmail = spqm.partner.PartnerEmail

                    Dim logo As System.Drawing.Image

                    ' Any failure to read the configured logo file falls back to the built-in logo
                    ' resource.
                    Try
                        logo = System.Drawing.Image.FromFile(LocalSettings.companyLogo)
                    Catch ex As Exception
                        logo = My.Resources.insertyourlogo
                    End Try

                    ' The file goes to the temp folder, named from the description and the partner
                    ' name. For example, Audit and Miller give a cleaned name built from
                    ' Audit_Miller.pdf.
                    Dim pdfname As String = Path.GetTempPath() &
                    MainWindow.cleanFileName([qm].Description & "_" & spqm.partner.PartnerName & ".pdf")

                    Exporter.m_CreatePDF(qm, pdfname, selectedlanguage, logo, [qm].Description, "", spqm.language)
                    Dim mailsent As Boolean =
                        MainWindow.FsendEmailByOutlook(spqm.partner.PartnerEmail, pdfname, [qm], Nothing, Nothing)

                    If mailsent Then
                        PartnersSurveysSaveDB.SetStatus(spqm.QQGUID, "SENT", Survey.SurveyGUID.ToString())
                    End If
                    ' The grid is reloaded whether or not the mail was sent. The bar is not
                    ' recomputed here.
                    SetGridDatasource(True)
                Else
                    MainWindow.QCMsgBox("Load QM " & Survey.SurveySQLId & " failed", MainWindow.LogTypes.LogTypAlarm)
                End If
            End If

        Catch ex As Exception
            MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypeError)
        End Try
        Return

    End Sub

    ''' <summary>
    ''' Double-clicking the description reveals the ID fields that Window_Loaded hid.
    ''' </summary>
    Private Sub TextBoxDescription_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles TextBoxDescription.MouseDoubleClick
        lbl_partnerId.Visibility = Visibility.Visible
        TextBoxID.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' Writes the selected row's current status to the database and ignores any errors. The bar is
    ''' then recounted either way.
    ''' </summary>
    Private Sub ComboBoxStatus_SelectionChanged()
        Dim dgp As DataGrid = datagrid
        Try
            If (IsNothing(dgp) = False) AndAlso IsNothing(dgp.SelectedItem) = False Then
                Dim spqm As SurveyPartnersModel = dgp.SelectedItem
                PartnersSurveysSaveDB.SetStatus(spqm.QQGUID, spqm.slstatus, Survey.SurveyGUID.ToString())
            End If
        Catch ex As Exception
        End Try
        SetColoredBar(Me.DataContext)
    End Sub

    ''' <summary>
    ''' When the selected row has no answers, a message is shown. With one answer, that answer is
    ''' used directly. With several, the answers dialog lets the user pick one. An answer id is
    ''' needed before the answers view opens and this window hides. Exceptions are ignored.
    ''' </summary>
    Private Sub btnAnswers_Click(sender As Object, e As RoutedEventArgs) Handles btnAnswers.Click
        Dim dgp As DataGrid = datagrid
        Dim AID As String
        Try
            If dgp Is Nothing = False Then
                Dim spqm As SurveyPartnersModel = dgp.SelectedItem
                If IsNothing(dgp.SelectedItem) = False Then
                    Dim answerlist As System.Collections.ObjectModel.ObservableCollection(Of AnswerHeader)
                    answerlist = AnswerHeader.loadAnswers(spqm.QQGUID)
                    If answerlist.Count = 1 Then
                        AID = answerlist.Item(0).AID
                    ElseIf answerlist.Count = 0 Then
                        MainWindow.QCMsgBox("No answers")
                    Else
                        Dim answerlistwindow As AnswersList = New AnswersList()
                        answerlistwindow.qqID = spqm.QQGUID
                        answerlistwindow.Partner = spqm.PartnerName
                        answerlistwindow.SurveyText = Survey.SurveyText
                        answerlistwindow.ShowDialog()
                        ' When the dialog closes without a selection, AID stays Nothing and
                        ' nothing opens.
                        AID = answerlistwindow.SelectedAID
                    End If
                    If Not IsNothing(AID) Then
                        Dim mw As MainWindow = My.Application.MainWindow
                        mw.ViewAnswers(AID, Me)
                        ' but this window could have been closed, than we get a runtime error telling us this window should not be null
                        Me.Hide()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnInsert2_Click(sender As Object, e As RoutedEventArgs) Handles btnInsert2.Click
        btnInsert_Click()
    End Sub

    ''' <summary>
    ''' Reloads the grid and passes the clicked part's name, which is the status label set in
    ''' SetColoredBar, to the loader as sStatus.
    ''' </summary>
    Private Sub ColoredBar1_Click(pPosition As Integer, pName As String) Handles ColoredBar1.Click
        SetGridDatasource(True, pName)
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs) Handles btnRefresh.Click
        doRefresh()
    End Sub
    ''' <summary>
    ''' Public, so callers outside this window can reload the assignments without a status filter
    ''' and recount the bar.
    ''' </summary>
    Public Sub doRefresh()
        SetGridDatasource(True)
        SetColoredBar(Me.DataContext)

    End Sub


    Private Sub btnSavePartner_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SavePartner()
    End Sub
    ''' <summary>
    ''' Copies the edited header fields into Survey, writes the status of each item in the grid, and
    ''' then saves the survey itself.
    ''' </summary>
    Private Sub SavePartner()
        Survey.SurveyText = TextBoxDescription.Text
        Survey.SurveyStatus = ComboBoxSurveyStatus.Text
        Survey.SurveyBeginDate = TextBoxBeginDate.Text
        Survey.SurveyEndDate = TextBoxEndDate.Text
        Survey.SurveyComment = TextBoxComment.Text
        ' Only the rows currently in the grid are written, which means only the rows returned by
        ' the most recent load.
        For i As Integer = 0 To datagrid.Items.Count() - 1
            Dim surveyPartner As SurveyPartnersModel = datagrid.Items(i)
            PartnersSurveysSaveDB.SetStatus(surveyPartner.QQGUID, surveyPartner.slstatus, Survey.SurveyId.ToString())
        Next

        Dim sql As String
        sql = SurveySaveDB.SaveSurvey(Survey)
        ' SaveSurvey returns an empty string on success. Any other text is shown inside the
        ' failure message.
        If sql = "" Then
            MainWindow.QCMsgBox(TranslateHelper.Translate("Survey saved"))
        Else
            MainWindow.QCMsgBox(TranslateHelper.Translate("Survey NOT saved [" & sql & "]"))
        End If
    End Sub

    Private Sub MetroWindow_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' F1 opens the help page for this window in the current language.
        If e.Key = Key.F1 Then
            Dim fa As New ws.FormActivation(selectedlanguage, LocalSettings.helpURL, helpflag, LocalSettings.helpbrowser)
            fa.showHelp(helpflag)
        End If

    End Sub

    Private Sub btnReport_Click(sender As Object, e As RoutedEventArgs) Handles btnReport.Click


        ' Saves first, which also shows the save message, and then builds the report model from
        ' the saved survey.
        SavePartner()
        Dim srm As New SurveyReportModel(Survey)
    End Sub

End Class
