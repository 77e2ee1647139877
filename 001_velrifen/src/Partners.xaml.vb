' Shows partner records from the database in a data grid, filtered by two checkboxes, and lets the
' user change their status, save them back, remove the ones marked DELETED, import or export CSV,
' and open survey dialogs. The window's DataContext and the grid's ItemsSource point at the same
' ObservableCollection, and most handlers read the collection back through DataContext.
' SetGridDatasource replaces that collection from the database, so status changes made on the
' models stay in memory until SavePartner writes them. Ids queued in deletedPartners are deleted
' during that save and then cleared.
Imports velrifen.ws
Imports GalaSoft.MvvmLight
Imports System.Globalization
Imports Microsoft.Windows
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Collections.ObjectModel

Public Class Partners


    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' Help anchor passed to the help viewer when F1 is pressed.
    ''' </summary>
    Private helpflag As String = "#partner"
    ''' <summary>
    ''' Filled by calling GetLanguage when the window is constructed, so constructing the window can
    ''' write and save the language setting.
    ''' </summary>
    Private selectedlanguage As Integer = GetLanguage()
    ''' <summary>
    ''' Holds PartnerId values queued by the two remove-deleted handlers; SavePartner deletes each
    ''' one from the database and then empties the list.
    ''' </summary>
    Dim deletedPartners As New ArrayList
    ''' <summary>
    ''' After the base template is applied, looks up the title bar part and paints it white; the
    ''' part may be absent from the template, hence the null check.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()


        Dim titleBar As UIElement = GetTemplateChild("PART_TitleBar")

        If ShowTitleBar Then
            If (titleBar IsNot Nothing) Then
                titleBar.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
            End If
        End If
    End Sub
    Public Property ReadLanguage() As Integer
        Get
            Return selectedlanguage
        End Get
        Set(ByVal value As Integer)
            selectedlanguage = value
        End Set
    End Property
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Or evaluates both sides; an empty connection string or a disabled DB flag closes the
        ' window before any data is loaded.
        If LocalSettings.connectionstr = "" Or LocalSettings.enableDB = False Then
            MainWindow.QCMsgBox("Enable DB management")
            Me.Close()
            Exit Sub
        End If

        TranslateForm()
        If datagrid IsNot Nothing Then
            SetGridDatasource()
        End If


        ' Clamps the window to the maximum size: a designed height of 900 with a maximum of 768
        ' becomes 768, while smaller sizes are kept as they are.
        Dim size As System.Drawing.Size = MainWindow.GetMaximumFormSize
        Me.Height = Math.Min(size.Height, Me.Height)
        Me.Width = Math.Min(size.Width, Me.Width)
    End Sub

    ''' <summary>
    ''' Reloads partners from the database using the two checkbox states, so any unsaved in-memory
    ''' edits are discarded. Setting both DataContext and ItemsSource to the same collection keeps
    ''' them in step, which the handlers that cast DataContext rely on.
    ''' </summary>
    Private Sub SetGridDatasource()
        Dim obc As ObservableCollection(Of PartnersModel) = PartnersSaveDB.loadPartners(checkDELETED.IsChecked, checkINACTIVE.IsChecked)
        Me.DataContext = obc


        datagrid.ItemsSource = obc

    End Sub

    ''' <summary>
    ''' Builds the column schema from the public properties of the first item's runtime type, then
    ''' fills one row per item by looking each property up by name. An empty list returns a table
    ''' with no columns.
    ''' </summary>
    Public Shared Function ConvertToDataTable(Of t)(list As IList(Of t)) As DataTable
        Dim table As New DataTable()
        If Not list.Any() Then
            Return table
        End If
        Dim fields() = list.First().GetType().GetProperties()
        For Each field In fields
            table.Columns.Add(field.Name, field.PropertyType)
        Next
        For Each item As t In list
            Dim row As DataRow = table.NewRow()
            For Each field In fields
                Dim itemField = item.GetType().GetProperty(field.Name)
                row(field.Name) = itemField.GetValue(item, Nothing)
            Next
            table.Rows.Add(row)
        Next
        Return table

    End Function
    ''' <summary>
    ''' A row scrolled out of view may have no container yet, so a Nothing result forces layout and
    ''' scrolls to the item to realize the row before asking again. The index must lie within Items
    ''' or the Items lookup fails.
    ''' </summary>
    Public Function GetRow(index As Int32) As Microsoft.Windows.Controls.DataGridRow
        Dim row As Microsoft.Windows.Controls.DataGridRow = datagrid.ItemContainerGenerator.ContainerFromIndex(index)
        If row Is Nothing Then
            datagrid.UpdateLayout()
            datagrid.ScrollIntoView(datagrid.Items(index))
            row = datagrid.ItemContainerGenerator.ContainerFromIndex(index)
        End If
        Return row
    End Function

    Private Sub datagrid_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles datagrid.MouseDoubleClick




        ' Walks up from the clicked element to the row that contains it; a click on a header or an
        ' empty area yields Nothing, which clears the selection and leads to the message below.
        Dim row = TryCast(ItemsControl.ContainerFromElement(datagrid, TryCast(e.OriginalSource, DependencyObject)), Microsoft.Windows.Controls.DataGridRow)


        Me.datagrid.SelectedItem = If(row Is Nothing, Nothing, row.Item)


        Try

            Dim w As New AssignedSurveys()
            Dim dc = Me.DataContext
            If Me.datagrid.SelectedItem Is Nothing Then
                MainWindow.QCMsgBox("you must choose one partner!")
                Return
            End If
            ' ShowDialog blocks this window until the assigned surveys dialog for the chosen
            ' partner is closed.
            Dim selectedPartner As PartnersModel = Me.datagrid.SelectedItem
            w.Partner = selectedPartner
            w.ShowInTaskbar = True
            w.Topmost = True
            w.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub


    Private Sub datagrid_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    End Sub
    Private Sub q_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)

    End Sub
    Private Sub TranslateForm()
        datagrid.Items.Refresh()


    End Sub
    ''' <summary>
    ''' Accepts only 1 or 2 from the stored setting; anything else, including a blank or non-numeric
    ''' value, is replaced by a value taken from the current culture and saved. For example, a
    ''' stored "3" under culture de-DE stores and returns 2, while an English culture gives 1.
    ''' </summary>
    Public Function GetLanguage() As Integer
        Dim sData = LocalSettings.LANGUAGE
        Dim langIdx As Integer = 0
        If Int32.TryParse(sData, langIdx) Then
            If langIdx = 1 Or langIdx = 2 Then

                Return langIdx
            End If
        End If
        ' if we got that far something went wrong or was blank, so assign a valid language

        Dim culture = CultureInfo.CurrentCulture
        If culture.TwoLetterISOLanguageName.ToLower = "en" Then
            LocalSettings.LANGUAGE = 1
            LocalSettings.Save()
            Return 1
        Else
            LocalSettings.LANGUAGE = 2
            LocalSettings.Save()
            Return 2
        End If


    End Function
    Private Sub Partners_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
    End Sub


    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Me.WindowState = Windows.WindowState.Minimized
    End Sub
    ''' <summary>
    ''' Window bounds captured by Button4 before maximizing and restored by Button2; they stay zero
    ''' until Button4 has been clicked.
    ''' </summary>
    Dim rLeft, rTop, rWidth, rHeight As Double
    ''' <summary>
    ''' Restores the normal state and the captured position and size, then swaps the buttons so only
    ''' the maximize button shows.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        Me.WindowState = Windows.WindowState.Normal
        Me.Left = rLeft
        Me.Top = rTop
        Me.RenderSize = New Windows.Size(rWidth, rHeight)
        Button2.Visibility = Windows.Visibility.Hidden
        Button4.Visibility = Windows.Visibility.Visible

    End Sub

    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the actual size before maximizing, because afterwards it would report the maximized
    ''' size.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As RoutedEventArgs) Handles Button4.Click
        rLeft = Me.Left
        rTop = Me.Top
        rWidth = Me.ActualWidth
        rHeight = Me.ActualHeight
        Button4.Visibility = Windows.Visibility.Hidden
        Button2.Visibility = Windows.Visibility.Visible
        Me.WindowState = Windows.WindowState.Maximized
    End Sub


    Private Sub btnSavePartner_Click(sender As Object, e As RoutedEventArgs)
        SavePartner()

    End Sub


    ''' <summary>
    ''' Writes every partner in the current collection and counts a save as successful when the call
    ''' returns an empty string. It then deletes each queued id, counting every attempt whatever its
    ''' outcome. The saved message subtracts the delete count: 10 successful saves with 3 queued ids
    ''' shows 7.
    ''' </summary>
    Private Sub SavePartner()
        Dim result As String
        Dim PartnersCount As Integer = 0
        Dim DeletedPartnersCount As Integer = 0
        Dim ov As ObservableCollection(Of PartnersModel) = Me.DataContext

        Try
            For Each p As PartnersModel In ov
                result = PartnersSaveDB.SavePartner(p)
                If result = "" Then

                    PartnersCount += 1
                End If
            Next

            If Not IsNothing(deletedPartners) Then
                For Each o As Object In deletedPartners

                    DeletedPartnersCount += 1
                    PartnersSaveDB.DeletePartner(o)
                Next
                ' Emptied so the same ids are not deleted again on the next save; an exception in
                ' the loop skips this, leaving the ids queued.
                deletedPartners.Clear()
            End If

            If PartnersCount > 0 Then
                MainWindow.QCMsgBox(TranslateHelper.Translate("Partners saved: ") & PartnersCount - DeletedPartnersCount)
            End If
            If DeletedPartnersCount > 0 Then
                MainWindow.QCMsgBox(TranslateHelper.Translate("Partners deleted: ") & DeletedPartnersCount)
            End If
            If PartnersCount = 0 And DeletedPartnersCount = 0 Then
                MainWindow.QCMsgBox(TranslateHelper.Translate("No Partner saved!"))
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
        ' Reloads from the database after the save whether or not it failed, replacing the
        ' collection the grid shows.
        SetGridDatasource()

    End Sub


    Private Sub datagrid_RowEditEnding(sender As Object, e As Microsoft.Windows.Controls.DataGridRowEditEndingEventArgs)
    End Sub
    ''' <summary>
    ''' Opens the same new-partner dialog; the row's position comes from the reload order, not from
    ''' the selected row.
    ''' </summary>
    Private Sub btnInsertBelow_Click(sender As Object, e As RoutedEventArgs)

        btnNewPartner_Click(sender, e)

    End Sub
    ''' <summary>
    ''' Only marks the selected partner DELETED in memory; the record leaves the database only
    ''' through a remove-deleted action.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs)
        Try


            Dim mydatagrid = datagrid
            If mydatagrid IsNot Nothing Then
                If mydatagrid.SelectedItem Is Nothing Then
                    Return
                End If
                Dim obc As ObservableCollection(Of PartnersModel) = Me.DataContext
                Dim pm As PartnersModel = mydatagrid.SelectedItem

                pm.PartnerStatus = "DELETED"

            End If

        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)

        End Try


    End Sub

    Private Sub ComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Same flow as the double-click handler, but it reports a missing selection through MessageBox
    ''' instead of QCMsgBox.
    ''' </summary>
    Private Sub btnDetails_Click()
        If Me.datagrid.SelectedItem Is Nothing Then

            MessageBox.Show("Please choose a partner ")
            Return
        End If
        Dim w As New AssignedSurveys()
        Dim selectedPartner As PartnersModel = Me.datagrid.SelectedItem
        w.Partner = selectedPartner
        w.ShowInTaskbar = True
        w.Topmost = True
        w.ShowDialog()

    End Sub
    ''' <summary>
    ''' Uses Show rather than ShowDialog, so this window stays usable while the assigned surveys
    ''' window is open.
    ''' </summary>
    Private Sub ButtonAssignedSurveys_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAssignedSurveys.Click
        Try

            Dim w As New AssignedSurveys
            Dim dc = Me.DataContext
            If Me.datagrid.SelectedItem Is Nothing Then
                MainWindow.QCMsgBox("Please choose a partner ")
                Return
            End If
            Dim selectedPartner As PartnersModel = Me.datagrid.SelectedItem
            w.Partner = selectedPartner

            w.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' The CreatePartner dialog receives the new model; after it closes the grid is reloaded from
    ''' the database, so anything the dialog stored appears and unsaved grid edits are lost.
    ''' </summary>
    Private Sub btnNewPartner_Click(sender As Object, e As RoutedEventArgs) Handles btnNewPartner.Click
        Dim mydatagrid = datagrid
        If IsNothing(mydatagrid) Then
            Return
        End If

        Try

            Dim newPartner As New PartnersModel()
            Dim window As New CreatePartner(newPartner)

            window.ShowInTaskbar = True
            window.Topmost = True
            window.ShowDialog()

            SetGridDatasource()

        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
    End Sub

    Private Sub datagrid_Sorting()

    End Sub

    ''' <summary>
    ''' After the survey dialog closes, links the chosen survey to every partner in the current
    ''' collection whose status is ACTIVE. The collection reflects the checkbox filter and any
    ''' unsaved status changes, and each link carries only the partner's id.
    ''' </summary>
    Private Sub btnAssignSurvey_Click(sender As Object, e As RoutedEventArgs) Handles btnAssignSurvey.Click


        Dim partnerSurvey As New PartnerSurvey
        Dim seletedsurvey As String
        Dim result As Integer = 0

        partnerSurvey.ShowInTaskbar = True
        partnerSurvey.Topmost = True
        partnerSurvey.ShowDialog()

        ' A cancelled dialog or an empty survey id leaves everything unchanged.
        If Not partnerSurvey.SelectedSID Is Nothing AndAlso Not partnerSurvey.SelectedSID = "" Then

            Dim obc As ObservableCollection(Of PartnersModel) = Me.DataContext

            For Each p As PartnersModel In obc


                ' Exact, case-sensitive match against the status string.
                If p.PartnerStatus = "ACTIVE" Then
                    Dim partnerSurveyModel As New PartnersSurveyModel
                    partnerSurveyModel.Survey.SurveyId = partnerSurvey.SelectedSID
                    partnerSurveyModel.Partner = New PartnersModel
                    partnerSurveyModel.Partner.PartnerId = p.PartnerId
                    partnerSurveyModel.Status = partnerSurvey.status
                    partnerSurveyModel.Comment = partnerSurvey.Comment

                    If PartnersSurveyDBDataParser.SurveyPartnerToDB(partnerSurveyModel) Then

                        result += 1
                    End If
                End If

            Next
            ' Nothing is shown when no link was stored.
            If result > 0 Then

                MainWindow.QCMsgBox(result & " partners assigned to " & partnerSurvey.SurveyName)

            End If

        End If

    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As RoutedEventArgs) Handles btnRefresh.Click
        SetGridDatasource()
    End Sub

    ''' <summary>
    ''' The save button is made visible once editing starts or the current cell moves; nothing in
    ''' this window hides it again.
    ''' </summary>
    Private Sub beginEdit(sender As Object, e As Microsoft.Windows.Controls.DataGridBeginningEditEventArgs) Handles datagrid.BeginningEdit

        btnSavePartner.Visibility = Windows.Visibility.Visible

    End Sub
    Private Sub dataGrid_CellEditEnding(sender As Object, e As Microsoft.Windows.Controls.DataGridCellEditEndingEventArgs)
        btnSavePartner.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub datagrid_CurrentCellChanged(sender As Object, e As EventArgs) Handles datagrid.CurrentCellChanged

        btnSavePartner.Visibility = Windows.Visibility.Visible


    End Sub

    ''' <summary>
    ''' Handles both Checked and Unchecked so the filter reloads on every toggle, which also drops
    ''' unsaved changes.
    ''' </summary>
    Private Sub checkINACTIVE_Checked(sender As Object, e As RoutedEventArgs) Handles checkINACTIVE.Checked, checkINACTIVE.Unchecked
        SetGridDatasource()

    End Sub

    Private Sub checkDELETED_Checked(sender As Object, e As RoutedEventArgs) Handles checkDELETED.Checked, checkDELETED.Unchecked
        SetGridDatasource()
    End Sub

    ''' <summary>
    ''' Exports whatever the current collection holds, including status changes not yet saved.
    ''' </summary>
    Private Sub btnExport_Click(sender As Object, e As RoutedEventArgs) Handles btnExport.Click
        Dim dc = Me.DataContext
        PartnerCSV.SavePartners(dc)

    End Sub

    ''' <summary>
    ''' Replaces the grid contents with the CSV records without touching the database; they are
    ''' written only when SavePartner runs. A Nothing result leaves the grid as it was.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As RoutedEventArgs) Handles btnImport.Click
        Dim ocl As ObservableCollection(Of PartnersModel) = PartnerCSV.LoadCSVPartner
        If Not IsNothing(ocl) Then
            Me.DataContext = ocl
            datagrid.ItemsSource = ocl

            datagrid.Items.Refresh()



        End If


    End Sub


    ''' <summary>
    ''' Marks every partner DELETED in memory, rebinding and refreshing the grid once per item;
    ''' database deletion still needs a remove-deleted action.
    ''' </summary>
    Private Sub btnDelAll_Click(sender As Object, e As RoutedEventArgs) Handles btnDelAll.Click
        Dim oc As ObservableCollection(Of PartnersModel) = Me.DataContext
        For Each p As PartnersModel In oc
            p.PartnerStatus = "DELETED"
            Me.DataContext = oc
            datagrid.ItemsSource = oc

            datagrid.Items.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' After Yes, queues the id of each partner marked DELETED, then SavePartner saves every row
    ''' and deletes the queued ids. With 5 rows of which 2 are marked, the saved message shows 3 and
    ''' the deleted message shows 2.
    ''' </summary>
    Private Sub btnremDEL_Click(sender As Object, e As RoutedEventArgs) Handles btnremDEL.Click
        Dim oc As ObservableCollection(Of PartnersModel) = Me.DataContext
        Dim msg As MsgBoxResult = MainWindow.QCMsgBoxQ("Delete the records which are marked DELETED in the database?", "Delete Partners", MainWindow.DisplayTypes.DisplayYesNo)

        Try
            If msg = Microsoft.VisualBasic.MsgBoxResult.Yes Then

                For Each p As PartnersModel In oc
                    If p.PartnerStatus = "DELETED" Then
                        deletedPartners.Add(p.PartnerId)
                    End If
                Next

                Me.DataContext = oc
                datagrid.ItemsSource = oc
                SavePartner()
                ' SavePartner has already reloaded the collection from the database, so this
                ' refresh redraws the reloaded data.
                datagrid.Items.Refresh()

            End If


        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)

        End Try


    End Sub

    ''' <summary>
    ''' F1 opens help for this window in the stored language, using the configured help address and
    ''' browser.
    ''' </summary>
    Private Sub MetroWindow_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.Key = Key.F1 Then
            Dim fa As New FormActivation(selectedlanguage, LocalSettings.helpURL, helpflag, LocalSettings.helpbrowser)
            fa.showHelp(helpflag)
        End If
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets every partner in the collection to ACTIVE in memory only.
    ''' </summary>
    Private Sub ButtonAllToActive_Click(sender As Object, e As RoutedEventArgs)
        Dim oc As ObservableCollection(Of PartnersModel) = Me.DataContext
        For Each p As PartnersModel In oc
            p.PartnerStatus = "ACTIVE"
            Me.DataContext = oc
            datagrid.ItemsSource = oc
            datagrid.Items.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' Sets every partner in the collection to INACTIVE in memory only.
    ''' </summary>
    Private Sub ButtonAllToInactive_Click(sender As Object, e As RoutedEventArgs)
        Dim oc As ObservableCollection(Of PartnersModel) = Me.DataContext
        For Each p As PartnersModel In oc
            p.PartnerStatus = "INACTIVE"
            Me.DataContext = oc
            datagrid.ItemsSource = oc
            datagrid.Items.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' Same flow as btnremDEL_Click: queue the ids of DELETED partners, save all rows, then delete
    ''' the queued ids.
    ''' </summary>
    Private Sub ButtonRemoveDeleted_Click(sender As Object, e As RoutedEventArgs)
        Dim oc As ObservableCollection(Of PartnersModel) = Me.DataContext
        Dim msg As MsgBoxResult = MainWindow.QCMsgBoxQ("Remove the records which are marked DELETED in the database?", "Remove Partners", MainWindow.DisplayTypes.DisplayYesNo)

        Try
            If msg = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                For Each p As PartnersModel In oc
                    If p.PartnerStatus = "DELETED" Then
                        deletedPartners.Add(p.PartnerId)
                    End If
                Next
                Me.DataContext = oc
                datagrid.ItemsSource = oc
                SavePartner()
                datagrid.Items.Refresh()
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)

        End Try

    End Sub

    Private Sub datagrid_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles datagrid.PreviewKeyUp
        Dim i As Integer
        Select Case e.Key
            Case Key.A
                Dim p As PartnersModel = datagrid.SelectedItem
                If Not IsNothing(p) Then
                    p.PartnerStatus = "ACTIVE"
                    datagrid.SelectedItem = p
                    i = datagrid.SelectedIndex
                    If i + 1 < datagrid.Items.Count Then datagrid.SelectedIndex = i + 1

                End If
            Case Key.I
                Dim p As PartnersModel = datagrid.SelectedItem
                If Not IsNothing(p) Then
                    p.PartnerStatus = "INACTIVE"
                    datagrid.SelectedItem = p
                    i = datagrid.SelectedIndex
                    If i + 1 < datagrid.Items.Count Then datagrid.SelectedIndex = i + 1

                End If
            Case Key.D
                Dim p As PartnersModel = datagrid.SelectedItem
                If Not IsNothing(p) Then
                    p.PartnerStatus = "DELETED"
                    datagrid.SelectedItem = p
                    i = datagrid.SelectedIndex
                    If i + 1 < datagrid.Items.Count Then datagrid.SelectedIndex = i + 1

                End If
        End Select
    End Sub

    Private Sub datagrid_SelectionChanged_1(sender As Object, e As SelectionChangedEventArgs) Handles datagrid.SelectionChanged

    End Sub


End Class
