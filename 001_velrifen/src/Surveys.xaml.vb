' Shows a window that lists surveys in a data grid, bound through DataContext, and lets the user
' edit, insert, delete, save, assign partners and send questionnaire PDFs for them. Window_Loaded
' runs only when a connection string is set and the database is enabled. It loads the survey
' collection, makes it both DataContext and the grid's ItemsSource, and keeps field-by-field
' copies in loadedSurveys. On closing, CheckDataContextItems compares the current DataContext with
' those copies and offers SaveSurveys, which writes every survey and then deletes the IDs that
' btnDelete_Click queued in deletedSurveys. The visual-tree helpers GetRow, GetCellsPresenter,
' GetCell and FindVisualParent locate a newly inserted row's cell so it can be focused and
' selected.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input
Imports Microsoft.Windows.Controls
Imports GalaSoft.MvvmLight.Extras
Imports CustomControls.ColoredBar
Public Class Surveys
    ''' <summary>
    ''' Help topic key passed to the help form when F1 is pressed.
    ''' </summary>
    Dim helpflag As String = "#surveys"
    ''' <summary>
    ''' Set once while the window is constructed, so GetLanguage runs then and may write
    ''' LocalSettings. It holds 1 or 2 and is the language passed to PDF creation and help.
    ''' </summary>
    Dim selectedlanguage As Integer = GetLanguage()
    ''' <summary>
    ''' Survey IDs, stored as strings, of rows removed by btnDelete_Click. They are deleted in the
    ''' database only when SaveSurveys or btnNew_Click runs, and entries stay in the list
    ''' afterwards.
    ''' </summary>
    Dim deletedSurveys As ArrayList = New ArrayList
    ''' <summary>
    ''' Cleared by the save button, after which closing no longer asks about unsaved changes for the
    ''' rest of the window's life.
    ''' </summary>
    Private showSaveChanges As Boolean = True
    ''' <summary>
    ''' Restore bounds captured by Button4_Click before maximizing and reapplied by Button2_Click.
    ''' </summary>
    Private rLeft As [Double]
    Private rTop As [Double]
    Private rWidth As [Double]
    Private rHeight As [Double]

    ''' <summary>
    ''' Snapshot of the surveys as first loaded. It holds new SurveyModel objects with copied
    ''' fields, so edits made in the grid do not reach it, and only Window_Loaded fills it.
    ''' </summary>
    Dim loadedSurveys As ObservableCollection(Of SurveyModel) =
     New ObservableCollection(Of SurveyModel)()
    ''' <summary>
    ''' Paints the template's title bar part white, but only when the template provides
    ''' PART_TitleBar and ShowTitleBar is set.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Dim TitleBarElement = DirectCast(GetTemplateChild("PART_TitleBar"), UIElement)
        If ShowTitleBar And TitleBarElement IsNot Nothing Then
            TitleBarElement.SetValue(System.Windows.Controls.Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If
    End Sub
    ''' <summary>
    ''' Reads or replaces the language used later for PDFs and help. Setting it does not write
    ''' LocalSettings.
    ''' </summary>
    Public Property ReadLanguage As Integer
        Get
            Return selectedlanguage
        End Get
        Set(ByVal value As Integer)
            selectedlanguage = value
        End Set
    End Property

    ''' <summary>
    ''' Check if the surveys have been changed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Surveys_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Once SaveSurveys has run from the save button this is False and the window closes
        ' without a prompt.
        If showSaveChanges = True Then
            ' CheckDataContextItems yields Nothing when DataContext is not exactly a survey
            ' collection, and Not Nothing is True, so that case also prompts. Two empty lists also
            ' count as unequal, so a window loaded with no surveys still asks.
            If Me.DataContext IsNot Nothing AndAlso Not CheckDataContextItems(loadedSurveys) Then
                ' Yes saves and closes. No closes without saving. Cancel sets e.Cancel, which
                ' keeps the window open.
                Select Case MainWindow.QCMsgBoxQ("Do you want to save the changes?", "Save changes?", MainWindow.DisplayTypes.DisplayYesNo)
                    Case MsgBoxResult.Yes
                        SaveSurveys()
                    Case MsgBoxResult.No
                    Case MsgBoxResult.Cancel
                        e.Cancel = True
                End Select
            End If

        End If
    End Sub

    Private Sub Window_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

    End Sub

    Private Sub btnDetails_Click1(sender As Object, e As RoutedEventArgs) Handles btnDetails.Click
        btnDetail_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Opens SurveyDetails non-modally for the selected row, so several detail windows can be open
    ''' at once. An invalid cast or any other exception is caught below and shown as an error
    ''' message.
    ''' </summary>
    Private Sub btnDetail_Click(sender As Object, e As RoutedEventArgs)
        Dim grd = datagrid
        Try
            If grd IsNot Nothing Then
                If datagrid.SelectedItem IsNot Nothing Then

                    Dim details As SurveyDetails = New SurveyDetails()
                    If datagrid.SelectedItem Is Nothing Then
                        MainWindow.QCMsgBox("Please choose a survey.", MainWindow.LogTypes.LogTypInformation)
                        Exit Sub
                    End If
                    Dim selected As SurveyModel = DirectCast(grd.SelectedItem, SurveyModel)
                    details.Survey = selected
                    details.Show()
                Else
                    MainWindow.QCMsgBox("Please choose a survey.", MainWindow.LogTypes.LogTypInformation)
                End If

            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypeError)
        End Try


    End Sub

    ''' <summary>
    ''' The order matters here: the status list is loaded before the surveys, DataContext is set
    ''' before SetGridDatasource casts it, and the snapshot is copied from the same collection the
    ''' grid shows.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' With the database disabled nothing is loaded. DataContext stays unset and loadedSurveys stays
        ' empty.
        If LocalSettings.connectionstr = "" Or LocalSettings.enableDB = False Then
            MsgBox("Enable DB management")
        Else


            MainWindow.LogEntry("Open: Surveys", MainWindow.LogTypes.LogTypInformation, "-", "Surveys", "FORM")
            ' Loaded first so the status list is available on SurveyModel before any survey rows
            ' are bound.
            SurveyModel.SurveyStatus_List = SurveySaveDB.loadStatusList()

            ' checkCLOSED.IsChecked decides whether closed surveys are included in the loaded
            ' list.
            Dim Qlist As ObservableCollection(Of SurveyModel) = SurveySaveDB.loadSurveys(checkCLOSED.IsChecked)
            Me.DataContext = Qlist


            TranslateForm()

            If datagrid IsNot Nothing Then
                SetGridDatasource()
            End If

            Dim Slist As ObservableCollection(Of SurveyModel) = DirectCast(Me.DataContext, ObservableCollection(Of SurveyModel))

            ' Copies the six fields that CheckEqualItems compares. Other fields such as
            ' SurveySQLId are not copied, so changes to them never trigger the save prompt.
            For i As Integer = 0 To Slist.Count - 1
                Dim q As New SurveyModel
                q.SurveyId = Slist(i).SurveyId
                q.SurveyStatus = Slist(i).SurveyStatus
                q.SurveyComment = Slist(i).SurveyComment
                q.SurveyBeginDate = Slist(i).SurveyBeginDate
                q.SurveyEndDate = Slist(i).SurveyEndDate
                q.SurveyText = Slist(i).SurveyText
                loadedSurveys.Add(q)
            Next

            ' Only shrinks the window to the allowed maximum and never enlarges it. For example,
            ' with a 900x700 limit a 1000x600 window becomes 900x600.
            Dim maxSize As System.Drawing.Size = MainWindow.GetMaximumFormSize()
            Me.Height = Math.Min(maxSize.Height, Me.Height)
            Me.Width = Math.Min(maxSize.Width, Me.Width)
        End If
    End Sub

  
    ''' <summary>
    ''' Returns True when both lists are Nothing. It returns False when exactly one is Nothing, when
    ''' the counts differ, or when both are empty. Otherwise it counts how many items of pListB have
    ''' some item in pListA that is equal on all six fields. Example: A=[s1,s2] and B=[s2,s1] gives
    ''' counter 2, which equals B's count, so the result is True. Order is ignored, and two B items
    ''' may match the same A item. pListA is passed ByRef but is not modified.
    ''' </summary>
    Private Function CheckEqualItems(ByRef pListA As ObservableCollection(Of SurveyModel), pListB As ObservableCollection(Of SurveyModel)) As Boolean
        Dim PListAIsNothing As Boolean = IsNothing(pListA)
        Dim PListBIsNothing As Boolean = IsNothing(pListB)
        If (PListAIsNothing And PListBIsNothing) Then
            Return True
        ElseIf (Not PListAIsNothing And Not PListBIsNothing) Then
            Dim ListACount As Integer = pListA.Count
            Dim ListBCount As Integer = pListB.Count
            If (ListACount = ListBCount) And (ListACount > 0) Then

                Dim counter As Integer = 0

                ' Index i walks pListB and j walks pListA. The swapped use below is harmless
                ' because both counts are equal here, and Exit For leaves only the inner loop.
                For i = ListACount - 1 To 0 Step -1
                    For j = ListBCount - 1 To 0 Step -1

                        Dim SurveyA As SurveyModel = TryCast(pListA(j), SurveyModel)
                        Dim SurveyB As SurveyModel = TryCast(pListB(i), SurveyModel)

                        Dim SurveyIdIsEqual As Boolean = SurveyA.SurveyId = SurveyB.SurveyId
                        Dim SurveyStatusIsEqual As Boolean = SurveyA.SurveyStatus = SurveyB.SurveyStatus
                        Dim SurveyCommentIsEqual As Boolean = SurveyA.SurveyComment = SurveyB.SurveyComment
                        Dim SurveyBeginDateIsEqual As Boolean = SurveyA.SurveyBeginDate = SurveyB.SurveyBeginDate
                        Dim SurveyEndDateIsEqual As Boolean = SurveyA.SurveyEndDate = SurveyB.SurveyEndDate
                        Dim SurveyTextIsEqual As Boolean = SurveyA.SurveyText = SurveyB.SurveyText

                        If (SurveyIdIsEqual And SurveyStatusIsEqual And SurveyCommentIsEqual And SurveyBeginDateIsEqual And SurveyEndDateIsEqual And SurveyTextIsEqual) Then
                            counter += 1
                            Exit For
                        End If

                    Next
                Next
                ' True only when every item of pListB found a match in pListA.
                If pListB.Count = counter Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' DataContext must already hold an ObservableCollection(Of SurveyModel), otherwise the
    ''' DirectCast throws. The grid is then bound to that same collection, so inserts and removals
    ''' on it show in the grid.
    ''' </summary>
    Private Sub SetGridDatasource()
        Dim Qlist As ObservableCollection(Of SurveyModel) = DirectCast(Me.DataContext, ObservableCollection(Of SurveyModel))
        Me.datagrid.ItemsSource = Qlist
    End Sub
    ''' <summary>
    ''' Rows are normally generated because virtualization is off in the XAML. The retry scrolls to
    ''' the item at index, which must be within the grid's items.
    ''' </summary>
    Public Function GetRow(index As Integer) As DataGridRow

        ' ContainerFromIndex returns Nothing when no row container exists for that index yet.
        ' After the layout update and scroll the lookup is repeated once, and Nothing can still be
        ' returned.
        Dim row As DataGridRow = DirectCast(datagrid.ItemContainerGenerator.ContainerFromIndex(index), DataGridRow)
        If row Is Nothing Then
            ' May be virtualized, bring into view and try again.
            datagrid.UpdateLayout()
            datagrid.ScrollIntoView(datagrid.Items(index))
            row = DirectCast(datagrid.ItemContainerGenerator.ContainerFromIndex(index), DataGridRow)
        End If
        Return row
    End Function

    Private Sub datagrid_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

    End Sub


    ''' <summary>
    ''' Follows only the first child at each level, depth-first, until it reaches a
    ''' DataGridCellsPresenter. VisualTreeHelper.GetChild(parent, 0) throws when a visual on that
    ''' path has no children.
    ''' </summary>
    Public Function GetCellsPresenter(parent As Visual) As Visual
        Dim count As Integer = VisualTreeHelper.GetChildrenCount(parent)
        Dim FirstChildVisual As Visual = DirectCast(VisualTreeHelper.GetChild(parent, 0), Visual)
        Dim child As Visual = FirstChildVisual
        If TypeOf child IsNot Microsoft.Windows.Controls.Primitives.DataGridCellsPresenter Then
            child = GetCellsPresenter(FirstChildVisual)
        End If
        Return child
    End Function
    'This Function retrieves (and creates if necessary) the DataGridCell object for misterious circumstances, if you sort using your
    'headers and for some reason, your DataGridRow has not been created yet (some circumstances virtualizing is the case), 
    'calling DataGrid.ScrollIntoView(Object) by the command, will solve the issue.

    Public Function GetCell(row As Integer, column As Integer) As DataGridCell

        ' row indexes the grid's items and column indexes datagrid.Columns. The result is Nothing
        ' when no row container can be produced, and may still be Nothing after the column scroll.
        Dim rowContainer As DataGridRow = GetRow(row)
        If rowContainer IsNot Nothing Then
            Dim presenter As Microsoft.Windows.Controls.Primitives.DataGridCellsPresenter =
                                                    DirectCast(GetCellsPresenter(rowContainer), Microsoft.Windows.Controls.Primitives.DataGridCellsPresenter)
            ' try to get the cell but it may possibly be virtualized
            Dim cell As DataGridCell = DirectCast(presenter.ItemContainerGenerator.ContainerFromIndex(column), DataGridCell)
            If cell Is Nothing Then
                ' now try to bring into view and retrieve the cell
                datagrid.ScrollIntoView(rowContainer, datagrid.Columns(column))
                cell = DirectCast(presenter.ItemContainerGenerator.ContainerFromIndex(column), DataGridCell)
                Return cell
            End If
            Return cell
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Goes from the column's generated content for the item to that content's Parent. It returns
    ''' Nothing for invalid cell info or when no content has been generated, and also when the
    ''' parent is not a DataGridCell.
    ''' </summary>
    Public Shared Function GetDataGridCell(
         cellInfo As DataGridCellInfo) As DataGridCell

        If Not cellInfo.IsValid Then
            Return Nothing
        End If
        Dim cellContent As System.Windows.FrameworkElement =
              cellInfo.Column.GetCellContent(cellInfo.Item)
        If cellContent Is Nothing Then
            Return Nothing
        End If
        Return TryCast(cellContent.Parent, DataGridCell)
    End Function
    ''' <summary>
    ''' Moves keyboard focus back to the grid itself whenever a cell edit is ending.
    ''' </summary>
    Private Sub datagrid_CellEditEnding(sender As Object, e As DataGridCellEditEndingEventArgs) Handles datagrid.CellEditEnding
        datagrid.Focus()
    End Sub
    ''' <summary>
    ''' While this partners collection is DataContext, every DirectCast to ObservableCollection(Of
    ''' SurveyModel) in this class throws, and CheckDataContextItems returns Nothing.
    ''' </summary>
    Private Sub SetDataContext(ByVal partners As System.Collections.ObjectModel.ObservableCollection(Of Partners))
        Me.DataContext = partners

    End Sub
    Private Sub q_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Refreshes the grid's items so that bound cells are rendered again.
    ''' </summary>
    Private Sub TranslateForm()
        datagrid.Items.Refresh()
    End Sub


    ''' <summary>
    ''' A stored LANGUAGE of "1" or "2" is returned without saving anything. Any other value, such
    ''' as "3" or "abc", falls back to the current culture: "en" stores and saves 1, and every other
    ''' language stores and saves 2.
    ''' </summary>
    Function GetLanguage() As Integer
        Dim find_language As String = LocalSettings.LANGUAGE
        Dim lng As Integer = 0
        If Integer.TryParse(find_language, lng) Then
            If lng = 1 Or lng = 2 Then
                Return lng
            End If
        End If
        If Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower = "en" Then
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
        Me.WindowState = System.Windows.WindowState.Minimized
    End Sub

    ''' <summary>
    ''' Returns to the normal state and reapplies the bounds captured by Button4_Click, then swaps
    ''' which of the two buttons is visible.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        windowState = Windows.WindowState.Normal
        Me.Left = Me.rLeft
        Me.Top = Me.rTop
        Me.RenderSize = New Size(Me.rWidth, Me.rHeight)
        Button2.Visibility = System.Windows.Visibility.Collapsed
        Button4.Visibility = System.Windows.Visibility.Visible
    End Sub

    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Bounds are read before maximizing because Left, Top and the actual size change once the
    ''' window is maximized.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As RoutedEventArgs) Handles Button4.Click
        Me.rLeft = Me.Left
        Me.rTop = Me.Top
        Me.rWidth = Me.ActualWidth
        Me.rHeight = Me.ActualHeight

        Button4.Visibility = System.Windows.Visibility.Collapsed
        Button2.Visibility = System.Windows.Visibility.Visible

        windowState = Windows.WindowState.Maximized
    End Sub

    ''' <summary>
    ''' A single left click on a cell focuses and selects it through openCellForEdit. It does not
    ''' start editing by itself.
    ''' </summary>
    Private Sub DataGridCell_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim cell As DataGridCell = DirectCast(sender, DataGridCell)
        openCellForEdit(cell)
    End Sub

    ''' <summary>
    ''' Skips a cell that is Nothing, already editing, or read-only. With FullRow selection it
    ''' selects the containing row, and for any other SelectionUnit it selects the cell itself.
    ''' </summary>
    Private Sub openCellForEdit(cell As DataGridCell)
        If (Not cell Is Nothing) AndAlso Not cell.IsEditing AndAlso Not cell.IsReadOnly Then
            If Not cell.IsFocused Then
                cell.Focus()
            End If

            Dim grid As DataGrid = FindVisualParent(Of DataGrid)(cell)
            If Not grid Is Nothing Then
                If grid.SelectionUnit <> DataGridSelectionUnit.FullRow Then
                    If Not cell.IsSelected Then
                        cell.IsSelected = True
                    End If
                Else
                    Dim row As DataGridRow = FindVisualParent(Of DataGridRow)(cell)
                    If Not row Is Nothing AndAlso Not row.IsSelected Then
                        row.IsSelected = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts at element itself, so the element is returned when it already is a T. It walks up the
    ''' visual tree and returns Nothing at the root or at a parent that is not a UIElement.
    ''' </summary>
    Private Shared Function FindVisualParent(Of T As UIElement)(element As UIElement) As T
        Dim parent As UIElement = element
        Do While Not parent Is Nothing
            Dim correctlyTyped As T = TryCast(parent, T)
            If Not correctlyTyped Is Nothing Then
                Return correctlyTyped
            End If

            parent = TryCast(VisualTreeHelper.GetParent(parent), UIElement)
        Loop
        Return Nothing
    End Function


    ''' <summary>
    ''' Depth-first search in child order. With a non-empty childName it returns the first T whose
    ''' Name matches, and descendants of a non-matching T are searched too. With an empty or Nothing
    ''' childName it returns the first T found. Nothing is returned if there is no match.
    ''' </summary>
    Public Shared Function FindChild(Of T As DependencyObject)(parent As DependencyObject, childName As String) As T
        ' Confirm parent and childName are valid. 
        If parent Is Nothing Then Return Nothing

        Dim foundChild As T = Nothing

        Dim childrenCount As Integer = VisualTreeHelper.GetChildrenCount(parent)
        For i As Integer = 0 To childrenCount - 1
            Dim child = VisualTreeHelper.GetChild(parent, i)
            ' If the child is not of the request child type child
            Dim childType = TryCast(child, T)
            If childType Is Nothing Then
                ' recursively drill down the tree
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
                    ' recursively drill down the tree
                    foundChild = FindChild(Of T)(child, childName)

                    ' If the child is found, break so we do not overwrite the found child.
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


    ''' <summary>
    ''' Saves every survey in DataContext, whether or not it changed. An empty ID shows an error,
    ''' but that survey is still saved. counter is the number saved minus the number of deletes: 5
    ''' saved and 2 deleted reports "Surveys saved: 3", while 1 saved and 2 deleted shows no
    ''' message.
    ''' </summary>
    Private Sub SaveSurveys()
        Dim counter As Integer = 0
        Dim surveyList As ObservableCollection(Of SurveyModel) = DirectCast(Me.DataContext, ObservableCollection(Of SurveyModel))
        For Each q As SurveyModel In surveyList
            If q.SurveyId = "" Then
                MainWindow.QCMsgBox("Survey ID is not set, please check", MainWindow.LogTypes.LogTypeError)
            End If
            counter += 1
            SurveySaveDB.SaveSurvey(q)
        Next
        ' do not forget to delete surveys
        For Each s In deletedSurveys
            SurveySaveDB.DeleteSurveys(CType(s, String))
            counter -= 1
        Next
        If counter > 0 Then
            MainWindow.QCMsgBox(TranslateHelper.Translate("Surveys saved: ") & counter, MainWindow.LogTypes.LogTypInformation)
        End If

    End Sub

    ''' <summary>
    ''' After an explicit save the closing prompt is turned off for good, even if more edits follow.
    ''' </summary>
    Private Sub btnSaveSurveys_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        SaveSurveys()
        showSaveChanges = False
    End Sub

    ''' <summary>
    ''' surveys is an Object, so Count and Insert are resolved late-bound at run time. Any exception
    ''' here, including one from CreateSurvey, is swallowed without a message.
    ''' </summary>
    Private Sub btnInsert_Click(sender As Object, e As RoutedEventArgs)
        Dim grd = datagrid
        If grd IsNot Nothing Then
            Dim surveys As Object = Me.DataContext
            Dim counter As Integer

            Try
                Dim newSurvey As New SurveyModel
                Dim st As CreateSurvey = New CreateSurvey(newSurvey)
                st.ShowDialog()
                ' CreateSurvey fills newSurvey. A SurveySQLId still the empty Guid's text after the
                ' dialog is treated as cancelled, and nothing is inserted.
                If newSurvey.SurveySQLId = Guid.Empty.ToString Then Exit Sub
                ' The count before the insert is the new item's index. For example, with 4 surveys
                ' the new one goes to index 4, and GetCell(4, 1) then targets the second column of
                ' that row.
                counter = surveys.count
                surveys.Insert(counter, newSurvey)

                Dim cell As DataGridCell = GetCell(counter, 1)
                openCellForEdit(cell)
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Removes the row from the bound collection at once. The database delete waits until the
    ''' queued ID is processed by a save.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs)
        Dim grd = datagrid
        If grd IsNot Nothing Then
            If datagrid.SelectedItem Is Nothing Then
                Exit Sub
            End If

            Dim surveys As ObservableCollection(Of SurveyModel) = DirectCast(Me.DataContext, ObservableCollection(Of SurveyModel))

            Dim selectedSurvey As SurveyModel = DirectCast(grd.SelectedItem, SurveyModel)

            Dim result As MessageBoxResult = System.Windows.MessageBox.Show("are you sure you want to delete this survey ? ", "Are you Sure", MessageBoxButton.YesNo)
            If result = MessageBoxResult.Yes Then
                surveys.Remove(selectedSurvey)
                deletedSurveys.Add(selectedSurvey.SurveyId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads from the database and rebinds, replacing any unsaved edits in the grid.
    ''' loadedSurveys is not rebuilt.
    ''' </summary>
    Private Sub ComboBox_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        Dim Qlist As ObservableCollection(Of SurveyModel) = SurveySaveDB.loadSurveys(checkCLOSED.IsChecked)
        Me.DataContext = Qlist
        SetGridDatasource()
    End Sub

    Private Sub ComboBox_SelectionChanged_1(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Opens PartnersList modally, preset with the selected survey's ID and text. A chosen partner
    ''' is written to the database immediately, independent of the save buttons. Without a selected
    ''' row nothing happens.
    ''' </summary>
    Private Sub ButtonAssignPartner_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim ListPartnersList As New PartnersList
        Dim Slist As ObservableCollection(Of SurveyModel) = DirectCast(Me.DataContext, ObservableCollection(Of SurveyModel))
        If datagrid.SelectedItem IsNot Nothing Then

            Dim selected As SurveyModel = DirectCast(datagrid.SelectedItem, SurveyModel)

            ListPartnersList.CurrentSID = selected.SurveyId
            ListPartnersList.SurveyText = selected.SurveyText
            ListPartnersList.ShowDialog()

            ' AndAlso stops after the Nothing check, so the empty-string comparison only runs on a
            ' real value.
            If Not (ListPartnersList.SelectedPID Is Nothing) AndAlso Not ListPartnersList.SelectedPID = "" Then


                Dim q As New PartnersSurveyModel
                q.Survey = selected
                q.Partner = New PartnersModel
                q.Partner.PartnerId = ListPartnersList.SelectedPID
                q.Status = ListPartnersList.status
                q.Comment = ListPartnersList.Comment
                PartnersSurveyDBDataParser.SurveyPartnerToDB(q)

            Else
                MainWindow.QCMsgBox("No partner selected")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the insert dialog and then saves the surveys right away. It stops at the first survey
    ''' with an empty ID, after the surveys before it are already saved and without running any
    ''' deletes. It changes neither showSaveChanges nor deletedSurveys.
    ''' </summary>
    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs) Handles btnNew.Click
        btnInsert_Click(sender, e)

        Dim surveyList As ObservableCollection(Of SurveyModel) = DirectCast(Me.DataContext, ObservableCollection(Of SurveyModel))


        For Each q As SurveyModel In surveyList
            If q.SurveyId = "" Then
                MainWindow.QCMsgBox("Some surveys are without ID. Please fill ID before saving into database", MainWindow.LogTypes.LogTypeError)

                Exit Sub
            End If
            SurveySaveDB.SaveSurvey(q)

        Next

        ' do not forget to delete quests
        For Each s In deletedSurveys
            SurveySaveDB.DeleteSurveys(CType(s, String))
        Next
    End Sub

    ''' <summary>
    ''' Loads the questionnaire by the selected survey's SurveySQLId and fills the sender fields
    ''' from LocalSettings. The QC type's survey_by_partner flag then chooses between one PDF and
    ''' mail per partner, or a single PDF in My Documents with no mail. Errors anywhere are shown as
    ''' a message.
    ''' </summary>
    Private Sub btnMail_Click()
        Dim grd = datagrid
        Dim finalQuest As QuestionnaireModel


        Try
            If grd IsNot Nothing Then
                If datagrid.SelectedItem IsNot Nothing Then

                    Dim selectedSurvey = DirectCast(grd.SelectedItem, SurveyModel)

                    finalQuest = QuestionnaireSaveDB.LoadQuestionnair(selectedSurvey.SurveySQLId)

                    ' Reads as "finalQuest is not Nothing". Without a questionnaire nothing is
                    ' produced and no message appears.
                    If finalQuest Is Nothing = False Then
                        finalQuest.QQCompany = CStr(MainWindow.Nz(LocalSettings.company, ""))
                        finalQuest.QQName = CStr(MainWindow.Nz(LocalSettings.username, ""))
                        finalQuest.QQEmail = CStr(MainWindow.Nz(LocalSettings.email, ""))
                        finalQuest.QQTelphone = CStr(MainWindow.Nz(LocalSettings.telephone, ""))

                        Dim logo As System.Drawing.Image
                        Try
                            ' Any failure to load the configured logo file falls back to the
                            ' built-in resource image.
                            logo = System.Drawing.Image.FromFile(LocalSettings.companyLogo)
                        Catch ex As Exception
                            logo = My.Resources.insertyourlogo
                        End Try

                        ' Single quotes are doubled so that the QC type text stays inside the SQL
                        ' string literal.
                        Dim surveyByPartner = DBLayer.LookUpQuery("select survey_by_partner from stbl_qctypes where qc_type = '" & finalQuest.QCTYPE.ToString.Replace("'", "''") & "'", True)
                        If CType(surveyByPartner, Boolean) Then
                            Dim PartnerList As ObservableCollection(Of SurveyPartnersModel) = SurveyPartnersModel.loadSPartner_sid(selectedSurvey.SurveyId, True, "")
                            If PartnerList.Count > 0 Then
                                If PartnerList.Count > 1 Then
                                    ' With more than one partner the user must confirm first.
                                    ' Cancel exits before any PDF is created or mail is sent.
                                    If MsgBox("Number of selected Partners: " & PartnerList.Count & " Continue?", MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then Exit Sub
                                End If
                                For Each sp In PartnerList


                                    ' The same finalQuest object is reused, and these per-partner
                                    ' fields are overwritten on each pass. A QQGUID that
                                    ' Guid.Parse rejects ends the loop through the outer Catch,
                                    ' and later partners are not mailed.
                                    finalQuest.QQGUID = Guid.Parse(sp.QQGUID)
                                    finalQuest.QQAName = sp.PartnerName
                                    finalQuest.QQACompany = sp.PartnerCompany
                                    finalQuest.QQAEmail = sp.PartnerEmail
                                    finalQuest.QQATelphone = sp.PartnerTelephone
                                    finalQuest.QQAPartnerTitle = sp.PartnerTitle


                                    ' One PDF per partner in the temp folder. cleanFileName is
                                    ' applied only to the file name, not to the temp path.
                                    Dim strPDFfilename = Path.GetTempPath & MainWindow.cleanFileName(finalQuest.Description & "_" & sp.PartnerName & ".pdf")
                                    Exporter.m_CreatePDF(finalQuest, strPDFfilename, selectedlanguage, logo, finalQuest.Description, "", Nothing)

                                    ' The partner row is marked SENT only when the Outlook send
                                    ' returns True.
                                    If MainWindow.FsendEmailByOutlook(sp.partner.PartnerEmail, strPDFfilename, finalQuest, Nothing, Nothing) = True Then
                                        PartnersSurveysSaveDB.SetStatus(sp.QQGUID, "SENT", selectedSurvey.SurveyId.ToString)
                                    End If
                                Next

                                ' Reloads so the grid shows the updated statuses, which also
                                ' discards unsaved grid edits.
                                Dim Qlist As ObservableCollection(Of SurveyModel) = SurveySaveDB.loadSurveys(checkCLOSED.IsChecked)
                                Me.DataContext = Qlist
                                SetGridDatasource()
                            Else
                                MainWindow.QCMsgBox("No Partner selected", MainWindow.LogTypes.LogTypWarning)
                            End If

                        Else
                            ' The PDF goes to the Velrifen folder under My Documents, named from
                            ' the description and QC type.
                            Dim pdffilename As String = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Velrifen\") & MainWindow.cleanFileName(finalQuest.Description & "_" & finalQuest.QCTYPE.ToString & ".pdf")
                            Exporter.m_CreatePDF(finalQuest, pdffilename, selectedlanguage, logo, finalQuest.Description, "", Nothing)
                            MainWindow.QCMsgBox("PDF created: " & pdffilename & " for qc type " & finalQuest.QCTYPE.ToString & ". No mail sent", MainWindow.LogTypes.LogTypInformation)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypeError)
        End Try

    End Sub

    ''' <summary>
    ''' Does the same as btnDetail_Click, but opens the details dialog modally and reports errors
    ''' with MsgBox.
    ''' </summary>
    Private Sub btnDetails_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim details As SurveyDetails = New SurveyDetails()
            If datagrid.SelectedItem Is Nothing Then
                MainWindow.QCMsgBox("Please choose a survey.")
                Exit Sub
            End If
            Dim selected As SurveyModel = DirectCast(datagrid.SelectedItem, SurveyModel)
            details.Survey = selected
            details.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Has no declared return type, so it returns Object. It gives CheckEqualItems' result only
    ''' when DataContext's type is exactly ObservableCollection(Of SurveyModel). Otherwise it falls
    ''' through and returns Nothing, and a Nothing DataContext throws on GetType, which is reported
    ''' and also returns Nothing.
    ''' </summary>
    Private Function CheckDataContextItems(ByRef pSurveyList As ObservableCollection(Of SurveyModel))
        Try


            If GetType(ObservableCollection(Of SurveyModel)) Is Me.DataContext.GetType Then


                Dim CheckedSurveyList As ObservableCollection(Of SurveyModel) = DirectCast(Me.DataContext, ObservableCollection(Of SurveyModel))
                Return CheckEqualItems(CheckedSurveyList, pSurveyList)
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
    End Function

    Private Sub datagrid_SelectionChanged_1(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Counts the surveys per status and builds one ColorPart for each status with a non-zero
    ''' count, in the fixed order CREATED, SENT, RECEIVED, PASSED, FAILED, CLOSED. Statuses outside
    ''' these six are not counted. Example: SENT, SENT, CLOSED gives a white SENT part with Amount 2
    ''' and a black CLOSED part with Amount 1.
    ''' </summary>
    Private Sub SetColoredBar(ByVal pSurveys As ObservableCollection(Of SurveyModel))
        Dim CountCreated, CountSent, CountReceived, CountPassed, CountFailed, countClosed As Integer
        For i = 0 To pSurveys.Count - 1

            Select Case pSurveys.Item(i).SurveyStatus
                Case "CREATED"
                    CountCreated = CountCreated + 1
                Case "SENT"
                    CountSent = CountSent + 1
                Case "RECEIVED"
                    CountReceived = CountReceived + 1
                Case "PASSED"
                    CountPassed = CountPassed + 1
                Case "FAILED"
                    CountFailed = CountFailed + 1
                Case "CLOSED"
                    countClosed = countClosed + 1
            End Select
        Next
        Dim cpList As New List(Of ColorPart)


        If CountCreated > 0 Then
            Dim cp As New ColorPart
            cp.Name = "CREATED"
            cp.TooltipTitle = "CREATED"
            cp.Amount = CountCreated
            cp.Backbrush = Brushes.Gray
            cpList.Add(cp)
        End If

        If CountSent > 0 Then
            Dim cp As New ColorPart
            cp.Name = "SENT"
            cp.TooltipTitle = "SENT"
            cp.Amount = CountSent
            cp.Backbrush = Brushes.White
            cpList.Add(cp)
        End If

        If CountReceived > 0 Then
            Dim cp As New ColorPart
            cp.Name = "RECEIVED"
            cp.TooltipTitle = "RECEIVED"
            cp.Amount = CountReceived
            cp.Backbrush = Brushes.Yellow
            cpList.Add(cp)
        End If
        If CountPassed > 0 Then
            Dim cp As New ColorPart
            cp.Name = "PASSED"
            cp.TooltipTitle = "PASSED"
            cp.Amount = CountPassed
            cp.Backbrush = Brushes.Green
            cpList.Add(cp)
        End If
        If CountFailed > 0 Then
            Dim cp As New ColorPart
            cp.Name = "FAILED"
            cp.TooltipTitle = "FAILED"
            cp.Amount = CountFailed
            cp.Backbrush = Brushes.Red
            cpList.Add(cp)
        End If
        If countClosed > 0 Then
            Dim cp As New ColorPart
            cp.Name = "CLOSED"
            cp.TooltipTitle = "CLOSED"
            cp.Amount = countClosed
            cp.Backbrush = Brushes.Black
            cpList.Add(cp)
        End If
        
        If cpList.Count > 0 Then
        End If

    End Sub

    Private Sub btnMail2_Click(sender As Object, e As RoutedEventArgs) Handles btnMail2.Click
        btnMail_Click()
    End Sub

    ''' <summary>
    ''' F1 opens help for this window's topic in the selected language.
    ''' </summary>
    Private Sub MetroWindow_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.Key = Key.F1 Then
            Dim F As New ws.FormActivation(selectedlanguage, LocalSettings.helpURL, helpflag, LocalSettings.helpbrowser)
            F.showHelp(helpflag)
        End If
    End Sub

    ''' <summary>
    ''' Handles both Checked and Unchecked, so every toggle reloads the list, with closed surveys
    ''' included only while checked. loadedSurveys keeps the first load, so the closing comparison
    ''' is still made against it.
    ''' </summary>
    Private Sub checkCLOSED_Checked(sender As Object, e As RoutedEventArgs) Handles checkCLOSED.Unchecked, checkCLOSED.Checked
        Dim Qlist As ObservableCollection(Of SurveyModel) = SurveySaveDB.loadSurveys(checkCLOSED.IsChecked)
        Me.DataContext = Qlist
        SetGridDatasource()
    End Sub
End Class
