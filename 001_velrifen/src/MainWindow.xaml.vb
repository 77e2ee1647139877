' Manages the main questionnaire window. At startup it can offer to reopen the newest autosaved
' questionnaire, and it turns the database save commands on or off. It builds the file lists from
' the Documents\Velrifen folder, from isolated storage and, when enabled, from database tables. It
' also binds the data grid to the QuestionnaireModel in DataContext and walks the grid's visual
' tree to reach a cell for editing. Paths are collected as lowercase strings in loadedFiles, which
' is never cleared here and so grows across calls; UpdateComboBox and prepareComboLst both turn
' those paths into FileName entries in _fileslist.
#Region "Imports"

Imports Microsoft.Windows.Controls
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Collections.Specialized
Imports System.Threading
Imports System.IO

#End Region

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

#Region " Fields "

    ''' <summary>
    ''' Set by SetGridDatasource from its pDataGridMode argument and passed straight to SetGridMode.
    ''' </summary>
    Private _isAnswerMode As Boolean
    ''' <summary>
    ''' Holds the caller's askForSave value only while LoadFilesComboBox rebuilds the combobox, then
    ''' goes back to True.
    ''' </summary>
    Private _askForSaveInComboboxChange As Boolean
    ''' <summary>
    ''' The most recent item added to Questions; OnQuestionAdded stores it and
    ''' worker_RunWorkerCompleted reads it after the delay.
    ''' </summary>
    Private last As Object
    ''' <summary>
    ''' Shared: databaseFeatures sets it from the LOGEVENTS parameter and clears it when the
    ''' database is off.
    ''' </summary>
    Private Shared LogEnabled As Boolean
    ''' <summary>
    ''' Shared language index passed to MessageBoxLog dialogs.
    ''' </summary>
    Private Shared selectedlanguage As Integer


#End Region


#Region "fournis par automatisme"

    ''' <summary>
    ''' Finds the file in Documents\Velrifen whose name starts with "$autosave" and has the latest
    ''' write time, then asks the user about it. Yes opens it, and No deletes it so it is not
    ''' offered again. Any exception, such as an unreadable folder, is swallowed and startup carries
    ''' on.
    ''' </summary>
    Private Sub CheckForAutomaticSave()
        Try
            Dim folderPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments), "Velrifen")

            If System.IO.Directory.Exists(folderPath) Then

                Dim searchFolder As String = folderPath
                Dim listfiles As String() = System.IO.Directory.GetFiles(searchFolder)
                If listfiles.Length > 0 Then
                    Dim listdatetime As New List(Of DateTime)
                    Dim listString As List(Of String) = listfiles.ToList
                    ' The loop walks backwards so RemoveAt can drop non-autosave names without
                    ' shifting entries still to be visited. listdatetime is therefore filled in
                    ' the opposite order to the filtered listString.
                    For i As Integer = listString.Count - 1 To 0 Step -1
                        Dim shortName As String = System.IO.Path.GetFileName(listString(i))
                        If Not (shortName.StartsWith("$autosave")) Then
                            listString.RemoveAt(i)
                            Continue For
                        End If
                        listdatetime.Add(System.IO.File.GetLastWriteTime(listString(i)))
                    Next

                    If listdatetime.Count > 0 Then
                        ' Reversing brings listdatetime into the same order as listString, so
                        ' index f names the same file in both. With A, $autosaveX, $autosaveY, the
                        ' loop keeps [X, Y] in listString and builds dates [Y, X], which become
                        ' [X, Y] here.
                        listdatetime.Reverse()
                        Dim d As DateTime = listdatetime(0)
                        Dim f As Integer = 0
                        For i As Integer = 0 To listdatetime.Count - 1
                            ' A negative difference means entry i is newer than the current best.
                            ' On equal times the earlier index wins.
                            If d.Subtract(listdatetime(i)).TotalSeconds < 0 Then
                                d = listdatetime(i)
                                f = i
                            End If
                        Next

                        ' Removes the 9 characters of the "$autosave" prefix to get the title
                        ' shown in the question.
                        Dim qqfileTitle As String = System.IO.Path.GetFileNameWithoutExtension(listString(f)).Remove(0, 9)


                        Dim templog As New MessageBoxLog(String.Format(TranslateHelper.Translate("OPENAUTOSAVEDFILE"), qqfileTitle, listdatetime(f).ToString), LogTypes.LogTypQuestion, selectedlanguage, DisplayTypes.DisplayYesNo, "Velrifen AutoSave", "", "", "", "")

                        templog.ShowDialog()
                        If templog.result = MsgBoxResult.Yes Then
                            OpenFile(listString(f))
                            ' Hides the autosave marker in the displayed file name after opening.
                            txt_selectedFile.Text = txt_selectedFile.Text.Replace("$autosave", "")

                        Else
                            DeleteFile(listString(f), "STARTING QC")
                        End If
                    End If


                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Database and trace "

    ''' <summary>
    ''' allowDB set to False forces the setting off first. When the database is enabled, both
    ''' save-to-database buttons are shown and enabled, and event logging follows the LOGEVENTS
    ''' parameter. When it is disabled, both buttons are collapsed and logging is off.
    ''' </summary>
    Public Sub databaseFeatures()
        If allowDB = False Then LocalSettings.enableDB = False
        If LocalSettings.enableDB Then
            mbSaveQuestionnairetodb.IsEnabled = True
            mbSaveQuestionnairetodbQQ.IsEnabled = True
            mbSaveQuestionnairetodb.Visibility = Windows.Visibility.Visible
            mbSaveQuestionnairetodbQQ.Visibility = Windows.Visibility.Visible

            If DBLayer.open_connection("") Then
                If DBLayer.ReadParameter("LOGEVENTS") = "ON" Then
                    LogEnabled = True
                Else
                    LogEnabled = False
                End If
            Else
                ' On a failed connection, the flag and buttons are switched off for the rest of
                ' this call. The user is then shown the configuration form, the connection is
                ' tried once more, and the settings are saved.
                LocalSettings.enableDB = False
                mbSaveQuestionnairetodb.IsEnabled = False
                mbSaveQuestionnairetodbQQ.IsEnabled = False
                QCMsgBox("Wrong connection string. Check settings for DB access", LogTypes.LogTypAlarm)
                Dim myfrm As New advancedConfigForm
                myfrm.ShowDialog()
                DBLayer.open_connection("")
                LocalSettings.Save()
            End If
        Else
            mbSaveQuestionnairetodb.IsEnabled = False
            mbSaveQuestionnairetodb.Visibility = Windows.Visibility.Collapsed
            mbSaveQuestionnairetodbQQ.IsEnabled = False
            mbSaveQuestionnairetodbQQ.Visibility = Windows.Visibility.Collapsed
            LogEnabled = False
        End If
    End Sub

#End Region

#Region "Aditional methods"


    ''' <summary>
    ''' Once the MetroWindow template is applied, paints its title bar white if it is shown. The
    ''' null check covers templates without a PART_TitleBar.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Dim titleBar As UIElement = DirectCast(Me.GetTemplateChild("PART_TitleBar"), UIElement)

        If (ShowTitleBar And (titleBar IsNot Nothing)) Then
            titleBar.SetValue(Panel.BackgroundProperty, New System.Windows.Media.SolidColorBrush(Colors.White))
        End If
    End Sub

    ' Load files in FilesComboBox
    Private Sub LoadFilesComboBox(askForSave As Object)
        ' CBool needs askForSave to be convertible to Boolean, or this line throws.
        _askForSaveInComboboxChange = CBool(askForSave)
        Dim folderPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) & "\Velrifen\"
        ' Creating the folder on first run keeps GetFiles below from failing.
        If Not Directory.Exists(folderPath) Then Directory.CreateDirectory(folderPath)
        Dim di As New DirectoryInfo(folderPath)

        Me.FilesComboBox.Items.Clear()


        Dim temp As New List(Of String)
        For Each f As System.IO.FileInfo In di.GetFiles("*.qq", IO.SearchOption.TopDirectoryOnly)
            ' Settings and container files are never listed. The match is a substring test on the
            ' lowercased full path.
            If f.FullName.ToLower().Contains("__settings__.qq") Then Continue For
            If f.FullName.ToLower().Contains("__container__.qq") Then Continue For
            ' Paths are stored lowercased, so a file differing only in case is not added twice.
            If Not (loadedFiles.Contains(f.FullName.ToLower())) Then loadedFiles.Add(f.FullName.ToLower())
        Next

        For Each f As System.IO.FileInfo In di.GetFiles("*.qqa", IO.SearchOption.TopDirectoryOnly)
            If Not (loadedFiles.Contains(f.FullName.ToLower())) Then loadedFiles.Add(f.FullName.ToLower())
        Next

        ' Paths remembered in isolated storage are added, lowercased, only if the file still
        ' exists.
        Dim reloadedFiles As List(Of String) = ReadIsolatedStorageFiles()
        For Each item As String In reloadedFiles
            If item.ToLower.Contains("__settings__.qq") Then Continue For
            If item.ToLower.Contains("__container__.qq") Then Continue For
            If Not (loadedFiles.Contains(item)) Then
                If File.Exists(item) Then loadedFiles.Add(item.ToLower())
            End If
        Next
        ' Passing Nothing leaves the combobox with no selection.
        UpdateComboBox(Nothing)
        _askForSaveInComboboxChange = True
    End Sub

    ''' <summary>
    ''' Adds each known path to the combobox and builds a FileName for it. The FileName gets a type
    ''' from the extension and a date read by loading the questionnaire, and is added to _fileslist
    ''' unless that list already contains it. If selected matches a path compared lowercased and
    ''' trimmed, the index returned by Items.Add becomes the selection.
    ''' </summary>
    Private Sub UpdateComboBox(selected As String)
        'Add files to combobox only if not already displayed
        Dim selectedIndex = -1
        For Each filePath As String In loadedFiles
            If Not (FilesComboBox.Items.Contains(filePath)) Then
                If filePath.ToLower().Trim().Equals(selected) Then
                    selectedIndex = FilesComboBox.Items.Add(New FileName(filePath))
                Else
                    FilesComboBox.Items.Add(New FileName(filePath))
                End If
            End If

            Dim fn As New FileName(filePath)
            If Path.GetExtension(filePath).ToUpper = ".QQ" Then
                fn.Type = "File QQ"
                ' A .qq file that fails to load is still listed, but without a date.
                Try
                    Dim model = QuestionnaireSave.LoadQuestionnair(filePath, False)
                    model.QuestionnaireMode = QuestionnaireModel.ModeTypes.EditMode
                    fn.QQDate = model.DateAndTime
                Catch ex As Exception

                End Try
            ElseIf Path.GetExtension(filePath).ToUpper = ".QQA" Then
                fn.Type = "File QQA"
                ' This load is not wrapped in Try, so a .qqa that fails to load ends the method
                ' with an exception.
                Dim model = QuestionnaireSave.LoadQuestionnair(filePath)
                model.QuestionnaireMode = QuestionnaireModel.ModeTypes.AnswerMode
                fn.QQDate = model.DateAndTime
            End If
            If Not (_fileslist.Contains(fn)) Then
                _fileslist.Add(fn)
            End If
        Next
        If selectedIndex >= 0 Then Me.FilesComboBox.SelectedIndex = selectedIndex
        If selectedIndex >= 0 Then Me.FilesComboBox.SelectedIndex = selectedIndex
    End Sub

    Private Function prepareComboLst() As List(Of FileName)
        Return prepareComboLst(False)
    End Function


    ''' <summary>
    ''' Rebuilds _fileslist from empty: database entries first when enableDB is on, then local
    ''' files. OnlyQQA skips the questionnaire header query and .qq files. The shared list instance
    ''' itself is returned, so a caller holding it sees later rebuilds.
    ''' </summary>
    Private Function prepareComboLst(OnlyQQA As Boolean) As List(Of FileName)
        _fileslist.Clear()
        Dim folderPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) & "\Velrifen\"
        Dim di As New DirectoryInfo(folderPath)
        Dim temp As New List(Of String)

        If LocalSettings.enableDB Then
            Try
                If Not (OnlyQQA) Then
                    ' Columns are read by position below: 0 is qlID and 1 is the description.
                    Dim qq As ADODB.Recordset = DBLayer.execute_Query("SELECT tbl_questlistheader.qlID, tbl_questlistheader.qq_description, tbl_questlistheader.qq_DateTime, tbl_questlistheader.ql_type  FROM tbl_questlistheader where ql_type='QQ' or ql_type='QQA'")
                    If Not IsNothing(qq) Then
                        Do Until qq.EOF
                            Dim questionnaireGuid As String = ""
                            If Not IsNothing(qq.Fields(0).Value) Then questionnaireGuid = CStr(qq.Fields(0).Value)
                            ' MoveNext must run before Continue Do, or the loop would read the
                            ' same row forever.
                            If questionnaireGuid = "" Then
                                qq.MoveNext()
                                Continue Do
                            End If
                            ' Guid.Parse throws on an ID that is not a GUID. The Catch below then
                            ' shows the message and abandons the remaining database rows, while
                            ' local files are still added afterwards.
                            Dim g = System.Guid.Parse(questionnaireGuid)
                            Dim gstring = g.ToString
                            ' An existing entry with the same ID is reused and updated, so
                            ' repeated rows do not create duplicates.
                            Dim fn As FileName = _fileslist.Where(Function(item As FileName) item.qqguid = questionnaireGuid).FirstOrDefault
                            If (fn Is Nothing) Then
                                fn = New FileName("")
                                _fileslist.Add(fn)
                            End If
                            fn.qqguid = CStr(qq.Fields(0).Value)
                            fn.Name = CStr(qq.Fields(1).Value)
                            fn.Type = "DB " & qq.Fields("ql_type").Value
                            ' Header rows of type QQA are labelled "DB QQ*" to keep them apart
                            ' from answer rows, which are labelled "DB QQA".
                            If qq.Fields("ql_type").Value = "QQA" Then fn.Type = "DB QQ*"
                            ' A NULL date leaves QQDate unset.
                            If qq.Fields("qq_DateTime").Value IsNot System.DBNull.Value Then
                                fn.QQDate = CStr(qq.Fields("qq_DateTime").Value)
                            End If
                            qq.MoveNext()


                        Loop
                    End If
                End If
                ' Runs whatever OnlyQQA is and lists every answer header whose status is not
                ' CLOSED. Each row becomes a new entry, with no check on its ID.
                Dim qqa As ADODB.Recordset = DBLayer.execute_Query("SELECT tbl_answerheader.aid,   tbl_answerheader.qq_description, tbl_answerheader.qq_DateTime  FROM tbl_answerheader where sastatus <> 'CLOSED'")
                If Not IsNothing(qqa) Then
                    Do Until qqa.EOF
                        Dim fn As New FileName("")
                        fn.qqguid = CStr(qqa.Fields("aid").Value)
                        fn.Name = CStr(qqa.Fields("qq_description").Value)
                        fn.Type = "DB QQA"
                        If qqa.Fields("qq_DateTime").Value IsNot System.DBNull.Value Then
                            fn.QQDate = CStr(qqa.Fields("qq_DateTime").Value)
                        End If
                        _fileslist.Add(fn)
                        qqa.MoveNext()

                    Loop
                End If
            Catch ex As Exception
                QCMsgBox("prepareComboLst " & ex.Message, LogTypes.LogTypeError)
            End Try
        End If
        If Not (OnlyQQA) Then
            For Each f As System.IO.FileInfo In di.GetFiles("*.qq", IO.SearchOption.TopDirectoryOnly)
                If f.FullName.ToLower().Contains("__settings__.qq") Then Continue For
                If f.FullName.ToLower().Contains("__container__.qq") Then Continue For
                If Not (loadedFiles.Contains(f.FullName.ToLower())) Then loadedFiles.Add(f.FullName.ToLower())
            Next
        End If
        For Each f As System.IO.FileInfo In di.GetFiles("*.qqa", IO.SearchOption.TopDirectoryOnly)
            If Not (loadedFiles.Contains(f.FullName.ToLower())) Then loadedFiles.Add(f.FullName.ToLower())
        Next

        ' Unlike LoadFilesComboBox, no settings or container name filter is applied to these
        ' stored paths.
        Dim reloadedFiles As List(Of String) = ReadIsolatedStorageFiles()
        For Each item As String In reloadedFiles
            If Not (loadedFiles.Contains(item)) Then
                If File.Exists(item) Then loadedFiles.Add(item.ToLower())
            End If
        Next

        ' Entries built here carry only path and type; no questionnaire is loaded, so QQDate stays
        ' unset.
        For Each filePath As String In loadedFiles
            Dim fn As New FileName(filePath)
            If Path.GetExtension(filePath).ToUpper = ".QQ" Then
                fn.Type = "File QQ"
                ' loadedFiles can still hold .qq paths from earlier calls, so they are skipped
                ' here, not just when scanning the folder.
                If OnlyQQA = True Then Continue For
            ElseIf Path.GetExtension(filePath).ToUpper = ".QQA" Then
                fn.Type = "File QQA"
            End If
            If Not (_fileslist.Contains(fn)) Then
                _fileslist.Add(fn)
            End If
        Next

        Return _fileslist
    End Function

    ''' <summary>
    ''' Binds the grid with no startup check, no first row and edit mode.
    ''' </summary>
    Private Sub SetGridDatasource()
        SetGridDatasource(False, False, False)

    End Sub

    Private Sub SetGridDatasource(startupCheck As Boolean, firstLoad As Boolean, Optional pDataGridMode As Boolean = False)

        ' DirectCast throws if DataContext is not a QuestionnaireModel. Each call adds both
        ' handlers again, so calling twice on the same model makes them fire twice.
        Dim model As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)

        AddHandler DirectCast(model, INotifyPropertyChanged).PropertyChanged, AddressOf QuestionnaireViewModel_PropertyChanged
        AddHandler model.Questions.CollectionChanged, New NotifyCollectionChangedEventHandler(AddressOf OnQuestionAdded)
        datagrid.ItemsSource = model.Questions

        _isAnswerMode = pDataGridMode
        SetGridMode(_isAnswerMode)

        ' On first load, a blank question with Id "1" and the model's language is inserted at the
        ' top. Row 0, column 1 is then opened for editing.
        If firstLoad Then

            datagrid.SelectedIndex = 0
            Dim qm As QuestionnaireModel = DirectCast(datagrid.DataContext, QuestionnaireModel)
            Dim insertIndex As Integer = 0
            Dim firstQuestion As New QuestionModel
            firstQuestion.QM_language = qm.LANGUAGE
            firstQuestion.QuestionId = "1"
            qm.Questions.Insert(insertIndex, firstQuestion)

            datagrid.SelectedIndex = 0
            Dim cell As Microsoft.Windows.Controls.DataGridCell = GetCell(0, 1)
            openCellForEdit(cell)
            datagrid.BeginEdit()


        End If
        ' A NaN row height lets each row size to its content.
        datagrid.RowHeight = Double.NaN
    End Sub


    ''' <summary>
    ''' Gets the row container, then its cells presenter, then the cell by column index. If
    ''' virtualization has not created the cell yet, the row is scrolled into view and the lookup
    ''' runs once more. Returns Nothing when the row cannot be found or an exception occurs.
    ''' </summary>
    Public Function GetCell(row As Integer, column As Integer) As Microsoft.Windows.Controls.DataGridCell
        Dim res As Microsoft.Windows.Controls.DataGridCell = Nothing

        Try

            Dim rowContainer As Microsoft.Windows.Controls.DataGridRow = GetRow(row)

            If Not (rowContainer Is Nothing) Then
                Dim presenter As Microsoft.Windows.Controls.Primitives.DataGridCellsPresenter = DirectCast(GetCellsPresenter(rowContainer), Microsoft.Windows.Controls.Primitives.DataGridCellsPresenter)

                Dim cell As Microsoft.Windows.Controls.DataGridCell = DirectCast(presenter.ItemContainerGenerator.ContainerFromIndex(column), Microsoft.Windows.Controls.DataGridCell)
                If cell Is Nothing Then
                    datagrid.ScrollIntoView(rowContainer.Item, datagrid.Columns(column))
                    cell = DirectCast(presenter.ItemContainerGenerator.ContainerFromIndex(column), Microsoft.Windows.Controls.DataGridCell)
                    Return cell
                End If
                Return cell

            End If

        Catch ex As Exception
            LogEntry(ex.Message, LogTypes.LogTypeError, "GetCell")
            Return Nothing
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Searches depth-first, following only the first child at each level, until it reaches a
    ''' DataGridCellsPresenter. Where there are no children, GetChild throws, the exception is
    ''' logged, and Nothing is returned from that level upward.
    ''' </summary>
    Public Function GetCellsPresenter(ByVal parent As Visual) As Visual
        Try
            Dim child As Visual = Nothing
            Dim numVisuals As Integer = VisualTreeHelper.GetChildrenCount(parent)
            Dim FirstChild As Visual = DirectCast(VisualTreeHelper.GetChild(parent, 0), Visual)
            child = FirstChild
            If Not (TypeOf (child) Is Microsoft.Windows.Controls.Primitives.DataGridCellsPresenter) Then

                child = GetCellsPresenter(FirstChild)
            End If

            GetCellsPresenter = child
        Catch ex As Exception
            LogEntry(ex.Message, LogTypes.LogTypeError, "GetCellsPresenter")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' If the container for index has not been generated, forcing layout and scrolling the item
    ''' into view makes the grid create it before the second lookup. The result can still be
    ''' Nothing.
    ''' </summary>
    Public Function GetRow(ByVal index As Integer) As Microsoft.Windows.Controls.DataGridRow
        Dim row As Microsoft.Windows.Controls.DataGridRow = DirectCast(datagrid.ItemContainerGenerator.ContainerFromIndex(index), Microsoft.Windows.Controls.DataGridRow)
        If Not (row Is Nothing) Then

        Else
            datagrid.UpdateLayout()
            datagrid.ScrollIntoView(datagrid.Items(index))
            row = DirectCast(datagrid.ItemContainerGenerator.ContainerFromIndex(index), Microsoft.Windows.Controls.DataGridRow)
        End If
        Return row
    End Function

    ''' <summary>
    ''' Only the first of the new items is tracked. The background worker sleeps 100 ms, so the
    ''' completion handler runs that long after the add, on the thread that started the worker.
    ''' </summary>
    Private Sub OnQuestionAdded(sender As Object, e As NotifyCollectionChangedEventArgs)
        If (e.Action = NotifyCollectionChangedAction.Add) Then
            last = e.NewItems(0)
            Dim worker As New BackgroundWorker
            AddHandler worker.RunWorkerCompleted, AddressOf worker_RunWorkerCompleted
            AddHandler worker.DoWork, AddressOf worker_DoWork
            worker.RunWorkerAsync()

        End If
    End Sub

    Private Sub worker_RunWorkerCompleted(sender As Object, e As EventArgs)

        ' If a second add happens within the delay, last already holds the newer item when the
        ' first worker completes.
        Dim itemUI As DependencyObject = datagrid.ItemContainerGenerator.ContainerFromItem(last)
        If Not (itemUI Is Nothing) Then
        End If


    End Sub

    Private Sub worker_DoWork(sender As Object, e As EventArgs)
        Thread.Sleep(100)
    End Sub

    Private Sub QuestionnaireViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

    End Sub

    Private Sub ContextMenuSetVisibility(menu As ContextMenu, name As String, designmode As Boolean)
        ContextMenuSetVisibility(menu, name, designmode, False)
    End Sub

    ''' <summary>
    ''' Acts only on the first menu item whose Name equals name. It is visible when designmode is
    ''' False, and collapsed when DBneeded is set and the database is off. Its header is replaced by
    ''' the translation of the uppercased name.
    ''' </summary>
    Private Sub ContextMenuSetVisibility(menu As ContextMenu, name As String, designmode As Boolean, DBneeded As Boolean)
        Dim i As Integer = 0
        If menu IsNot Nothing Then
            For Each item In menu.Items
                If name = item.Name Then
                    CType(item, MenuItem).Visibility = CByte(IIf(designmode = False, Windows.Visibility.Visible, Windows.Visibility.Collapsed))
                    If (DBneeded And Not (LocalSettings.enableDB)) Then CType(item, MenuItem).Visibility = Windows.Visibility.Collapsed
                    item.Header = TranslateHelper.Translate(name.ToUpper)
                    Return
                End If
                i += 1
            Next

        End If
    End Sub


    ''' <summary>
    ''' Same lookup and header translation as above, but the visibility is given directly by the
    ''' caller.
    ''' </summary>
    Private Sub ContextMenuSetVisibility(menu As ContextMenu, name As String, visible As Windows.Visibility)
        Dim i As Integer = 0
        If menu IsNot Nothing Then
            For Each item In menu.Items
                If name = item.Name Then
                    CType(item, MenuItem).Visibility = visible
                    item.Header = TranslateHelper.Translate(name.ToUpper)
                    Return
                End If
                i += 1
            Next

        End If
    End Sub

#End Region


End Class
