' Shows one partner's details and the surveys assigned to that partner, and lets the user edit the
' partner, assign or delete surveys, and email questionnaire PDFs. The caller must set Partner
' before the window loads, because Window_Loaded fills every field and loads the grid only when
' Partner is set. The grid's rows come from the DataContext, which SetGridDatasource(True) reloads
' from the database after each assign or delete. The grid helpers find rows, cells and parents
' through the visual tree. The minimize, maximize and restore buttons share saved window bounds in
' rLeft, rTop, rWidth and rHeight.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports MahApps.Metro.Controls
Imports Microsoft.Windows.Controls
Imports Microsoft.Windows.Controls.Primitives

Public Class AssignedSurveys
    Inherits MetroWindow

#Region "Form Presenter"

#End Region

#Region "PartnersProperties"
    ''' <summary>
    ''' Language code 1 or 2, set by GetLanguage in the constructor; it is passed to
    ''' checkCompanyAndName and m_CreatePDF and exposed through ReadLanguage.
    ''' </summary>
    Private selectedlanguage As Integer
    ''' <summary>
    ''' Created empty in the constructor.
    ''' </summary>
    Private deletedPartners As ArrayList
#End Region

#Region "Private Methods"

#End Region

#Region "Public Methods"

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' The title bar comes from the MetroWindow template, so it can only be looked up after the
        ' base template is applied; it is painted white only when it is shown and the template
        ' part exists.
        Dim titleBar As UIElement = CType(Me.GetTemplateChild("PART_TitleBar"), UIElement)
        If ShowTitleBar And Not titleBar Is Nothing Then
            titleBar.SetValue(System.Windows.Controls.Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If
    End Sub

#End Region

#Region "Fields"
    ''' <summary>
    ''' Backing field for Partner; while it is Nothing, Window_Loaded leaves the form blank and the
    ''' save, assign and mail handlers would fail when they read it.
    ''' </summary>
    Private _partner As PartnersModel


#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets and Sets Partner Object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Partner() As PartnersModel
        Get
            Return _partner
        End Get
        Set(ByVal value As PartnersModel)
            Me._partner = value
        End Set
    End Property

    Property ReadLanguage As Integer
        Get
            Return selectedlanguage
        End Get
        Set(value As Integer)
            selectedlanguage = value
        End Set
    End Property

#End Region


#Region "Constructors"


#End Region

#Region "Event Handlers"

    Private Sub Window_DataContextChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

    End Sub
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Both conditions are always checked because Or does not short-circuit; with no connection
        ' string or with the DB disabled, the user gets an error and no fields or grid are filled.
        If LocalSettings.connectionstr = "" Or LocalSettings.enableDB = False Then
            QCMsgBox("Enable DB management", LogTypes.LogTypeError)
            Exit Sub
        End If
        LogEntry("Open: Assigned Surveys", LogTypes.LogTypInformation, "-", "AssignedSurveys", "FORM")

        If Not Me.Partner Is Nothing Then
            Me.TextBoxPartnerCompany.Text = Me.Partner.PartnerCompany
            Me.TextBoxPartnerEmail.Text = Me.Partner.PartnerEmail
            Me.TextBlockPartnerID.Text = Me.Partner.PartnerId
            Me.TextBoxPartnerName.Text = Me.Partner.PartnerName

            ' Status choices are shown uppercase so they match the uppercased current status
            ' assigned to Text below.
            Dim s = PartnersModel.GetPartnerStatusList

            For Each item In s
                Me.ComboBoxPartnerStatus.Items.Add(item.key.ToString.ToUpper)
            Next
            ' Nz gives CREATED as the fallback when the partner has no status.
            Me.ComboBoxPartnerStatus.Text = Nz(Me.Partner.PartnerStatus, "CREATED").ToUpper
            Me.TextBoxPartnerTelephone.Text = Me.Partner.PartnerTelephone

            Me.ComboBoxPartnerTitle.ItemsSource = Me.Partner.PartnerTitleList
            Me.ComboBoxPartnerTitle.Text = Me.Partner.PartnerTitle_str.ToUpper


            ' Languages are listed uppercase; the selected text comes from the partner's language
            ' value as stored.
            Dim lang = clsLanguage.GetQueryLanguages(clsLanguage.LanguageMode.D)
            For Each item In lang
                Me.ComboBoxLanguage.Items.Add(item.Name.ToString.ToUpper)
            Next
            Me.ComboBoxLanguage.Text = Nz(Me.Partner.language.ToString, "")
            TranslateForm()
            ' Passing True loads this partner's assignments into the DataContext before the grid
            ' is bound.
            If Not Me.datagrid Is Nothing Then
                SetGridDatasource(True)
            End If

            ' Shrinks but never enlarges the window: with a maximum height of 900, a height of
            ' 1000 becomes 900, while 600 stays 600.
            Dim max = GetMaximumFormSize()

            Me.Height = Math.Min(max.Height, Me.Height)
            Me.Width = Math.Min(max.Width, Me.Width)
        End If

    End Sub
     ''' <summary>
     ''' Rebinds the grid to whatever collection is already in DataContext, without going to the
     ''' database.
     ''' </summary>
     Private Sub SetGridDatasource()
        SetGridDatasource(False)
    End Sub
    Private Sub SetGridDatasource(startupCheck As Boolean)

        If (startupCheck) Then
            ' Replaces the DataContext with a fresh load of this partner's assignments, so rows
            ' deleted or added in the database show up.
            Dim s = PartnersSurveysSaveDB.loadPartnerSurveys(Me.Partner.PartnerId)
            Me.DataContext = s
        End If
        ' DataContext must hold an ObservableCollection of PartnersSurveyModel here, or the cast
        ' throws.
        Dim dataSource = CType(DataContext, ObservableCollection(Of PartnersSurveyModel))

        datagrid.ItemsSource = dataSource

    End Sub

    ''' <summary>
    ''' A container exists only for a realized row. UpdateLayout and ScrollIntoView force generation
    ''' before the second lookup. Items(index) requires index to be within the grid's items.
    ''' </summary>
    Public Function GetRow(ByVal index As Integer) As DataGridRow

        Dim row As DataGridRow
        row = CType(datagrid.ItemContainerGenerator.ContainerFromIndex(index), DataGridRow)

        If (row Is Nothing) Then
            datagrid.UpdateLayout()
            ' Bring the row into view.
            datagrid.ScrollIntoView(datagrid.Items(index))
            ' Try to load the row again.
            row = CType(datagrid.ItemContainerGenerator.ContainerFromIndex(index), DataGridRow)
        End If
        ' The result can still be Nothing if the row was not generated even after scrolling.
        Return row

    End Function
    Private Sub datagrid_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles datagrid.MouseDoubleClick

    End Sub
    
    Private Sub datagrid_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles datagrid.PreviewMouseLeftButtonDown

    End Sub
    Private Sub datagrid_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles datagrid.SelectionChanged

    End Sub
    ''' <summary>
    ''' Follows only the first visual child at each level, recursing until it reaches the row's
    ''' DataGridCellsPresenter; this relies on the row template nesting the presenter along first
    ''' children.
    ''' </summary>
    Public Function GetCellsPresenter(parent As System.Windows.Media.Visual) As System.Windows.Media.Visual
        Dim childrenCount = System.Windows.Media.VisualTreeHelper.GetChildrenCount(parent)
        Dim child As Visual = CType(System.Windows.Media.VisualTreeHelper.GetChild(parent, 0), Visual)
        If TypeOf child Is Microsoft.Windows.Controls.Primitives.DataGridCellsPresenter Then Return child Else Return GetCellsPresenter(child)
    End Function


    ''' <summary>
    ''' Gets the row through GetRow, then asks the row's cells presenter for the column's container;
    ''' if that cell is not realized, it scrolls the column into view and asks once more. Returns
    ''' Nothing when the row cannot be obtained, and the retried cell may still be Nothing.
    ''' </summary>
    Public Function GetCell(row As Integer, column As Integer) As DataGridCell
        Dim cRow = GetRow(row)
        If cRow IsNot Nothing Then
            Dim presenter As DataGridCellsPresenter = DirectCast(GetCellsPresenter(cRow), DataGridCellsPresenter)
            Dim cell As DataGridCell = DirectCast(presenter.ItemContainerGenerator.ContainerFromIndex(column), DataGridCell)

            If cell Is Nothing Then
                datagrid.ScrollIntoView(cRow, datagrid.Columns(column))
                cell = DirectCast(presenter.ItemContainerGenerator.ContainerFromIndex(column), DataGridCell)
                Return cell
            Else
                Return cell
            End If
        Else
            Return Nothing

        End If
    End Function
    ''' <summary>
    ''' Finds the cell through the generated content element's parent, so it returns Nothing for an
    ''' invalid cell info or for content that has not been generated.
    ''' </summary>
    Public Shared Function GetDataGridCell(cellInfo As DataGridCellInfo) As DataGridCell
        If Not cellInfo.IsValid Then
            Return Nothing
        End If

        Dim cellContent = cellInfo.Column.GetCellContent(cellInfo.Item)

        If cellContent IsNot Nothing Then

            Return TryCast(cellContent.Parent, DataGridCell)

        End If
        Return Nothing
    End Function
    Private Sub datagrid_CellEditEnding(sender As Object, e As Microsoft.Windows.Controls.DataGridCellEditEndingEventArgs) Handles datagrid.CellEditEnding

        ' Moving focus back to the grid when an edit ends keeps keyboard input on the grid instead
        ' of the editor being torn down.
        datagrid.Focus()
    End Sub
    Private Sub SetDataContext(partners As ObservableCollection(Of Partners))
        If partners IsNot Nothing Then


            ' A Nothing argument leaves the current DataContext unchanged.
            Me.DataContext = partners

        End If

    End Sub

    Private Sub q_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

    End Sub
#Region "Translatex"

    ''' <summary>
    ''' Refreshing the items makes the grid re-read bound values after a language change.
    ''' </summary>
    Private Sub TranslateForm()
        '#### Translate

        datagrid.Items.Refresh()
    End Sub


#End Region
    ''' <summary>
    ''' Returns the stored language when it parses as 1 or 2. Otherwise it derives one from the
    ''' current culture and saves it: English culture gives 1, any other gives 2. For example, a
    ''' stored value of 3 on an English system is replaced with 1 and saved.
    ''' </summary>
    Public Function GetLanguage() As Integer

        ' get language form local settings
        Dim ls = LocalSettings.LANGUAGE
        Dim ts As Integer = 0
        ' And binds tighter than Or, so this reads as (TryParse AndAlso ts = 1) Or ts = 2;
        ' TryParse runs first either way, and the check accepts exactly 1 or 2.
        If Integer.TryParse(ls, ts) AndAlso ts = 1 Or ts = 2 Then
            Return ts
        Else
            If Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower = "en" Then
                LocalSettings.LANGUAGE = 1
                LocalSettings.Save()
                Return 1

            Else
                LocalSettings.LANGUAGE = 2
                LocalSettings.Save()
                Return 2
            End If
        End If

    End Function

#End Region
    Private Sub Partners_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        Me.WindowState = Windows.WindowState.Minimized
    End Sub

    ''' <summary>
    ''' Normal-state bounds captured by Button4 just before maximizing and reapplied by Button2;
    ''' they stay zero until Button4 has been clicked.
    ''' </summary>
    Private rLeft As Double
    Private rTop As Double
    Private rWidth As Double
    Private rHeight As Double
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        ' The state is set to Normal first so the saved position and size take effect on a
        ' restored window; the button swap leaves only the maximize button showing.
        Me.WindowState = Windows.WindowState.Normal
        Me.Left = rLeft
        Me.Top = rTop
        Me.RenderSize = New Windows.Size(rWidth, rHeight)
        Me.Button2.Visibility = Windows.Visibility.Collapsed
        Me.Button4.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button4.Click
        ' Bounds are captured before WindowState changes, because afterwards Left, Top and the
        ' actual size would reflect the maximized window.
        Me.rLeft = Me.Left
        Me.rTop = Me.Top
        Me.rWidth = Me.ActualWidth
        Me.rHeight = Me.ActualHeight

        Me.Button4.Visibility = Windows.Visibility.Collapsed
        Me.Button2.Visibility = Windows.Visibility.Visible
        Me.WindowState = Windows.WindowState.Maximized
    End Sub
    ' Open a cell for edit when it receives a single click.

    Private Sub DataGridCell_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        'Switch to edit mode if datagridcell is clicked
        Dim cell As DataGridCell = DirectCast(sender, DataGridCell)
        openCellForEdit(cell)
    End Sub

    ' On single click row can be selected, and cell is opened for edit if it is a
    ' editable type cell, and editing is possible.
    Private Sub openCellForEdit(cell As DataGridCell)
        ' Only cells that are not already editing and not read-only are handled; the cell gets
        ' focus, then either the cell or its whole row is selected, depending on the grid's
        ' SelectionUnit.
        If (Not (cell Is Nothing) AndAlso Not cell.IsEditing AndAlso Not cell.IsReadOnly) Then
            If Not cell.IsFocused Then
                cell.Focus()
            End If
            Dim parentGrid As DataGrid = FindVisualParent(Of DataGrid)(cell)
            If Not (parentGrid Is Nothing) Then

                If parentGrid.SelectionUnit <> DataGridSelectionUnit.FullRow Then

                    If Not cell.IsSelected Then
                        cell.IsSelected = True
                    End If


                Else

                    Dim row As DataGridRow = FindVisualParent(Of DataGridRow)(cell)

                    If Not (row Is Nothing) AndAlso Not row.IsSelected Then
                        row.IsSelected = True
                    End If

                End If

            End If

        End If

    End Sub

    ' Find a wanted parent element from visual tree
    Private Shared Function FindVisualParent(Of T As UIElement)(element As UIElement) As T

        ' The search starts at the element itself, so an element that is already of type T is
        ' returned; it returns Nothing once the walk passes the visual root.
        Dim parent As UIElement = element

        While parent IsNot Nothing

            Dim correctlyTyped = TryCast(parent, T)

            If correctlyTyped IsNot Nothing Then

                Return correctlyTyped

            End If

            parent = TryCast(VisualTreeHelper.GetParent(parent), UIElement)


        End While

        Return Nothing

    End Function

    Public Sub New()

        ' The language is resolved before InitializeComponent, so it is available to anything that
        ' runs while the window is built.
        Me.selectedlanguage = GetLanguage()
        Me.deletedPartners = New ArrayList

        ' This call is required by the designer.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Depth-first search of the visual tree. A child of the wrong type is searched recursively. A
    ''' child of type T is returned when no name is given, or when its Name matches; otherwise its
    ''' subtree is searched. Returns Nothing when parent is Nothing or nothing matches.
    ''' </summary>
    Public Shared Function FindChild(Of T As DependencyObject)(ByVal parent As DependencyObject, ByVal childName As String) As T

        ' Confirm parent and childName are valid.
        If parent Is Nothing Then Return Nothing

        Dim foundChild As T = Nothing

        Dim childrenCount As Integer = VisualTreeHelper.GetChildrenCount(parent)
        For i As Integer = 0 To childrenCount - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)
            ' If the child is not of the request child type child
            Dim childType As T = TryCast(child, T)
            If childType Is Nothing Then
                ' recursively drill down the tree
                foundChild = FindChild(Of T)(child, childName)

                ' If the child is found, break so we do not overwrite the found child. 
                If foundChild IsNot Nothing Then
                    Exit For
                End If
            ElseIf Not String.IsNullOrEmpty(childName) Then
                Dim element As FrameworkElement = TryCast(child, FrameworkElement)
                ' If the child's name is set for search
                If element IsNot Nothing AndAlso element.Name = childName Then
                    ' if the child's name is of the request name
                    foundChild = CType(child, T)
                    Exit For
                End If

                ' recursively drill down the tree
                foundChild = FindChild(Of T)(child, childName)

                ' If the child is found, break so we do not overwrite the found child. 
                If foundChild IsNot Nothing Then
                    Exit For
                End If
            Else
                ' child element found.
                foundChild = CType(child, T)
                Exit For
            End If
        Next

        Return foundChild
    End Function


    Private Sub btnSavePartner_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' Copies every edited field back into the shared Partner object before saving, so the
            ' object is changed even if the save then fails.
            Me.Partner.PartnerName = Me.TextBoxPartnerName.Text
            Me.Partner.PartnerCompany = Me.TextBoxPartnerCompany.Text
            Me.Partner.PartnerEmail = Me.TextBoxPartnerEmail.Text
            Me.Partner.PartnerTelephone = Me.TextBoxPartnerTelephone.Text

            Me.Partner.PartnerStatus = Me.ComboBoxPartnerStatus.Text

            Me.Partner.language = Me.ComboBoxLanguage.Text
            Me.Partner.PartnerTitle_str = Me.ComboBoxPartnerTitle.Text

            ' PartnerToDB returns an empty string on success; any other string is an error text,
            ' which is shown inside the not-saved message.
            Dim s = PartnersDBDataParser.PartnerToDB(Me.Partner)
            If s = "" Then
                QCMsgBox(TranslateHelper.Translate("Partner saved"))
            Else
                QCMsgBox(TranslateHelper.Translate("Partner not saved! [" & s & "]"))
            End If
        Catch ex As Exception
            QCMsgBox(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' Acts only when exactly one row is selected; after the database delete, the grid is reloaded
    ''' from the database rather than having the row removed locally.
    ''' </summary>
    Private Sub btnDelete_Click()

        If Not (Me.datagrid Is Nothing) Then
            If Me.datagrid.SelectedItems.Count = 1 Then
                If Me.datagrid.SelectedItem IsNot Nothing Then
                    Dim s = DirectCast(Me.datagrid.SelectedItem, PartnersSurveyModel)
                    PartnersSurveysSaveDB.SurveyPartnerDeleteDB(s)
                    Me.SetGridDatasource(True)
                    Me.datagrid.Items.Refresh()
                    Me.datagrid.UpdateLayout()
                    Me.UpdateLayout()
                End If


            End If

        End If
    End Sub
    Private Sub btnInsert_Click()

        AssignSurvey()

    End Sub
    Private Sub btnAssignSurvey_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnAssignSurvey.Click


        AssignSurvey()
    End Sub

    ''' <summary>
    ''' Opens the selection dialog modally for the current partner; nothing is saved unless it comes
    ''' back with a non-empty survey id.
    ''' </summary>
    Private Sub AssignSurvey()
        Dim ps As New PartnerSurvey
        ps.CurrentPID() = Me.Partner.PartnerId
        ps.PartnerName = Me.Partner.PartnerName
        ps.ShowDialog()

        If ps.SelectedSID IsNot Nothing AndAlso Not ps.SelectedSID = "" Then


            ' The new assignment carries a fresh PartnersModel holding only the partner id, plus
            ' the status and comment chosen in the dialog.
            Dim pm As New PartnersSurveyModel
            pm.Survey.SurveyId = ps.SelectedSID
            pm.Partner = New PartnersModel
            pm.Partner.PartnerId = Me.Partner.PartnerId
            pm.Status = ps.status
            pm.Comment = ps.Comment

            PartnersSurveyDBDataParser.SurveyPartnerToDB(pm)
            Dim s = PartnersSurveysSaveDB.loadPartnerSurveys(Me.Partner.PartnerId)

            ' Reloads from the database so the new assignment appears with the values stored for
            ' it.
            Me.SetGridDatasource(True)
            Me.datagrid.Items.Refresh()
            Me.datagrid.UpdateLayout()
            Me.UpdateLayout()

        End If

    End Sub


    Private Sub BtnPDFMail_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnPDFMail.Click
        
        Dim dg = datagrid
        ' The check on the sender's company and name runs before any selection check, so a failed
        ' check stops both single and multiple sends.
        If QuestionnaireSave.checkCompanyAndName(Me.selectedlanguage) = False Then Exit Sub
        Try

            If dg IsNot Nothing Then


                If dg.SelectedItems.Count = 1 Then

                    If dg.SelectedItem IsNot Nothing Then
                        Dim assignedSurvey = DirectCast(dg.SelectedItem, PartnersSurveyModel)
                        ' The questionnaire is loaded by the survey's SQL id; when nothing is
                        ' loaded, no PDF or mail is produced and the status is left unchanged.
                        Dim model As QuestionnaireModel =
                                QuestionnaireSaveDB.LoadQuestionnair(assignedSurvey.Survey.SurveySQLId)
                        If Not model Is Nothing Then

                            ' The sender fields come from LocalSettings and the recipient fields
                            ' from the window's Partner.
                            model.QQCompany = Nz(LocalSettings.company, "")
                            model.QQName = Nz(LocalSettings.username, "")
                            model.QQEmail = Nz(LocalSettings.email, "")
                            model.QQTelphone = Nz(LocalSettings.telephone, "")
                            model.QQAName = Partner.PartnerName
                            model.QQACompany = Partner.PartnerCompany
                            model.QQAPartnerTitle = Partner.PartnerTitle

                            ' The questionnaire takes its GUID from the assignment; Guid.Parse
                            ' throws on a malformed value, which the outer Catch reports.
                            model.QQGUID = Guid.Parse(assignedSurvey.QQGUID)
                            Dim companylogo As System.Drawing.Image
                            Try

                                ' If the configured logo file cannot be loaded, the bundled
                                ' placeholder image is used instead.
                                companylogo = System.Drawing.Image.FromFile(LocalSettings.companyLogo)
                            Catch ex As Exception
                                companylogo = My.Resources.insertyourlogo

                            End Try

                            ' The PDF goes to the temp folder, named from the description and
                            ' partner name: description Audit and partner P1 give Audit_P1.pdf
                            ' after cleanFileName.
                            Dim FileName As String = System.IO.Path.GetTempPath() & cleanFileName(model.Description & "_" & Partner.PartnerName & ".pdf")
                            m_CreatePDF(model, FileName, selectedlanguage, companylogo, model.Description, "", PartnersSurveyModel.language)
                            ' The logo is released once the PDF has been written.
                            companylogo.Dispose()

                            If FsendEmailByOutlook(assignedSurvey.Partner.PartnerEmail, FileName, model, Nothing, Nothing) Then

                                ' The assignment is marked SENT only when the send call reports
                                ' success.
                                PartnersSurveysSaveDB.SetStatus(assignedSurvey.QQGUID, "SENT", assignedSurvey.Survey.SurveyGUID.ToString)
                            End If


                        End If


                    End If

                ElseIf dg.SelectedItems.Count = 0 Then
                    QCMsgBox("No Survey selected!")
                ElseIf dg.SelectedItems.Count > 1 Then
                    ' With several rows selected, one PDF is made per row and all of them go in a
                    ' single mail; the address is taken from the last processed row.
                    Dim email As String = String.Empty
                    Dim files, ids, sids As New List(Of String)
                    For i = 0 To dg.SelectedItems.Count - 1

                        Dim assignedSurvey = DirectCast(dg.SelectedItems(i), PartnersSurveyModel)
                        Dim model As QuestionnaireModel =
                                QuestionnaireSaveDB.LoadQuestionnair(assignedSurvey.Survey.SurveySQLId)
                        ' Rows whose questionnaire fails to load are skipped, so they add no file
                        ' and are not marked SENT.
                        If Not IsNothing(model) Then
                            model.QQCompany = Nz(LocalSettings.company, "")
                            model.QQName = Nz(LocalSettings.username, "")
                            model.QQEmail = Nz(LocalSettings.email, "")
                            model.QQTelphone = Nz(LocalSettings.telephone, "")
                            model.QQAName = Partner.PartnerName
                            model.QQACompany = Partner.PartnerCompany
                            model.QQGUID = Guid.Parse(assignedSurvey.QQGUID)
                            Dim companylogo As System.Drawing.Image

                            Try

                                companylogo = System.Drawing.Image.FromFile(LocalSettings.companyLogo)
                            Catch ex As Exception
                                companylogo = My.Resources.insertyourlogo

                            End Try

                            Dim FileName As String = System.IO.Path.GetTempPath() & cleanFileName(model.Description & "_" & Partner.PartnerName & ".pdf")
                            m_CreatePDF(model, FileName, selectedlanguage, companylogo, model.Description, "", PartnersSurveyModel.language)
                            companylogo.Dispose()
                            email = assignedSurvey.Partner.PartnerEmail
                            files.Add(FileName)
                            ids.Add(assignedSurvey.QQGUID)
                            sids.Add(assignedSurvey.Survey.SurveyGUID.ToString)

                        End If
                    Next

                    ' Marks each collected assignment SENT only when the combined mail reports
                    ' success; ids and sids are filled together, so index i refers to the same row
                    ' in both lists.
                    If FsendEmailByOutlook(email, files, Nothing, Nothing) Then
                        For i = 0 To ids.Count - 1

                            PartnersSurveysSaveDB.SetStatus(ids(i), "SENT", sids(i))

                        Next
                    End If



                End If

            End If
        Catch ex As Exception

            QCMsgBox(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Requires a selected row; the details dialog is opened modally on the assignment's Survey,
    ''' and any exception is shown to the user.
    ''' </summary>
    Private Sub ButtonSurveyDetails_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ButtonSurveyDetails.Click
        Try
            Dim sd As New SurveyDetails
            If datagrid.SelectedItem Is Nothing Then

                QCMsgBox("Please choose a survey.", LogTypes.LogTypInformation)

                Exit Sub
            End If

            Dim assignedSurvey = DirectCast(datagrid.SelectedItem, PartnersSurveyModel)

            sd.Survey = assignedSurvey.Survey
            sd.ShowDialog()
        Catch ex As Exception

            QCMsgBox(ex, True)
        End Try


    End Sub
End Class
