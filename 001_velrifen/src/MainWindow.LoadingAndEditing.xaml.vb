' Loads a questionnaire into the main window from the database, a CSV file or an Excel file, and
' edits it through the shared data grid, the question and answer buttons and the window-closing
' prompt. Each loader puts the new model in place with SetDataContext, sets the grid's mode and
' data source, then picks the row style from LocalSettings.colorstatus. The CSV and Excel loaders
' also record the path in loadedFiles and the file combo box. Editing handlers act on the
' QuestionnaireModel bound to the datagrid, and the formatting buttons write tag markup into the
' current cell's TextBox. Closing stores the combo box's file names, may offer to save, and
' handles the autosave file.
Imports System.IO
Imports System.ComponentModel
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Microsoft.Windows.Controls
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Web
Imports velrifen.MainWindow.GridMode
Imports velrifen.QuestionnaireModel

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

#Region "designmode"


#End Region

#Region "fileOpeningQC"

    'flag for help\answer mode:
    Private Sub LoadFileDB(fn As FileName)
        ' The wait cursor is reset only at the end of the method, and there is no Try block, so an
        ' exception from the loader reaches the caller with the wait cursor still showing.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' A Nothing result means the load failed; the Else branch reports the failure using the
        ' questionnaire's qqguid.
        Dim newModel = QuestionnaireSaveDB.LoadQuestionnair(fn)
        If Not IsNothing(newModel) Then
            Me.SetDataContext(newModel)
            ' In editing mode only the grid's data source is set up. In answer mode only the grid
            ' mode is switched.
            If Not _isAnswerMode Then
                Me.SetGridDatasource(False, False, True)
            Else
                Me.SetGridMode(True)
            End If
            ' The same row-style choice appears in all three loaders: the colour-activated style
            ' when colorstatus is on, otherwise the plain demo style. TryCast gives Nothing if the
            ' resource is not a Style.
            If LocalSettings.colorstatus Then
                Me.datagrid.RowStyle = TryCast(Me.FindResource("DataGridDemoRowStyleColorActivated"), Style)
            Else
                Me.datagrid.RowStyle = TryCast(Me.FindResource("DataGridDemoRowStyle"), Style)
            End If

        Else
            QCMsgBox("Questionnaire could not be loaded (ID: " & fn.qqguid.ToString & ")", LogTypes.LogTypeError)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    ''' <summary>
    ''' Loads stored answers for the given questionnaire ID and always switches the grid to answer
    ''' mode, whatever _isAnswerMode is. helpFlag is set to "#answer", as the file loaders also do.
    ''' </summary>
    Public Sub LoadAnswerDB(QQGUID As String)
        Dim newModel = QuestionnaireSaveDB.LoadQuestionnairAnswers(QQGUID)
        If Not IsNothing(newModel) Then
            SetDataContext(newModel)
            Me.SetGridMode(True)
            helpFlag = "#answer"
            ' Shows a fixed label instead of a file path, because these answers do not come from a
            ' file.
            txt_selectedFile.Text = "Answer from DB"
            If LocalSettings.colorstatus Then
                Me.datagrid.RowStyle = TryCast(Me.FindResource("DataGridDemoRowStyleColorActivated"), Style)
            Else
                Me.datagrid.RowStyle = TryCast(Me.FindResource("DataGridDemoRowStyle"), Style)
            End If
        Else
            QCMsgBox("Answer-Questionnaire could not be loaded (ID: " & QQGUID & ")", LogTypes.LogTypeError)
        End If
    End Sub


    ''' <summary>
    ''' Returns True only once the model is loaded and displayed. It returns False with no message
    ''' when the loader gives Nothing, and with a translated error message when any step throws.
    ''' </summary>
    Private Function LoadFileCSV(filePath As String) As Boolean

        Try

            Dim newModel = QuestionnaireSaveCSV.LoadQuestionnair(filePath)
            If IsNothing(newModel) Then
                Return False

            End If

            Me.SetDataContext(newModel)

            ' loadedFiles holds lower-cased paths, so "C:\Q.csv" and "c:\q.csv" count as one file
            ' and are added to the combo box once.
            If Not loadedFiles.Contains(filePath.ToLower) Then
                loadedFiles.Add(filePath.ToLower)
                UpdateComboBox(filePath.ToLower.Trim)
            End If


            ' In answer mode the data source is not reset here. SetGridMode(True) runs in both
            ' modes.
            If Not _isAnswerMode Then
                Me.SetGridDatasource(False, False, False)
            End If
            Me.SetGridMode(True)
            helpFlag = "#answer"
            If LocalSettings.colorstatus Then
                Me.datagrid.RowStyle = TryCast(Me.FindResource("DataGridDemoRowStyleColorActivated"), Style)
            Else
                Me.datagrid.RowStyle = TryCast(Me.FindResource("DataGridDemoRowStyle"), Style)
            End If
            Return True
        Catch ex As Exception
            QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_ERROR_LOAD_FILE, selectedlanguage, "Couldn't load the specified file"), LogTypes.LogTypeError)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The warning is shown before any loading is attempted, so it appears even when the load then
    ''' fails. Apart from that, the steps match LoadFileCSV.
    ''' </summary>
    Private Function LoadFileExcel(filePath As String) As Boolean
        QCMsgBox("Format not fully supported for Import", LogTypes.LogTypWarning)

        Try
            Dim newModel = QuestionnaireSaveExcel.LoadQuestionnair(filePath)
            If IsNothing(newModel) Then
                Return False

            End If


            Me.SetDataContext(newModel)

            If Not loadedFiles.Contains(filePath.ToLower) Then
                loadedFiles.Add(filePath.ToLower)
                UpdateComboBox(filePath.ToLower.Trim)
            End If


            If Not _isAnswerMode Then
                Me.SetGridDatasource(False, False, False)
            End If
            Me.SetGridMode(True)
            helpFlag = "#answer"
            If LocalSettings.colorstatus Then
                Me.datagrid.RowStyle = TryCast(Me.FindResource("DataGridDemoRowStyleColorActivated"), Style)
            Else
                Me.datagrid.RowStyle = TryCast(Me.FindResource("DataGridDemoRowStyle"), Style)
            End If
            Return True
        Catch ex As Exception
            QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_ERROR_LOAD_FILE, selectedlanguage, "Couldn't load the specified file"), LogTypes.LogTypeError)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles File &gt; New. When there are unsaved changes, a document is being edited and the
    ''' model is not archived, it asks whether to save first. Choosing Cancel ends the handler
    ''' before anything is reset.
    ''' </summary>
    Private Sub NewMenuItem_Click(sender As Object, e As RoutedEventArgs)
        ' The cast assumes the window's DataContext is a QuestionnaireModel. This is the case once
        ' SetDataContext has run.
        Dim currentModel As QuestionnaireModel = CType(Me.DataContext, QuestionnaireModel)
        If _hasChanged Then
            If (Me._currentEditing IsNot Nothing) And (currentModel.QuestionnaireMode <> ModeTypes.ArchiveMode) Then
                Dim question As String = TranslateHelper.Translate(TranslationConstants.TXT_QUES_SAVE_MSG, selectedlanguage, "Do you want to save changes in current document ?")
                Dim title As String = TranslateHelper.Translate(TranslationConstants.TXT_QUES_SAVE_TITLE, selectedlanguage, "Save changes")
                Dim choice As MsgBoxResult = QCMsgBoxQ(question, title, DisplayTypes.DisplayYesNo)
                If choice = MsgBoxResult.Yes Then
                    ''saveOperation
                    If LocalSettings.enableDB = False Then

                        ' Without a database, the answering view (_isAnswerMode) saves the
                        ' answers, while the editing view saves the questionnaire itself.
                        If Me._isAnswerMode Then
                            Me.SaveAsAnswers(False, Nothing)
                        Else
                            Me.SaveAsQuestionnair(False, Nothing)
                        End If
                    Else
                        saveQuestionnaireToDataBase(True)
                    End If
                ElseIf choice = MsgBoxResult.Cancel Then
                    Exit Sub

                End If


            End If

            ' Runs whenever _hasChanged is set, even if no prompt was shown, and before the
            ' selection is set back to True below.
            Me.SetHasSelected(False)
        End If

        ' The answer-changed flag is shared through QuestionModel. It is cleared before the new
        ' empty model replaces the current one.
        QuestionModel.answerChanged = False
        Me.RecordGridMode(GridMode.EditMode, True)
        Me.SetHasSelected(True)
        Me.SetDataContext(New QuestionnaireModel)


        Me.txt_selectedFile.Text = ""
        ' The new document's description is the user name followed by the current date and time,
        ' for example "jdoe 01.02.2024 10:15:00" in the local format.
        Me.txtCompany.Text = LocalSettings.username & " " & Now()
        ' _currentEditing becomes non-Nothing here, so the next New can ask whether to save this
        ' document.
        Me._currentEditing = Me.txtCompany.Text

        ' Clearing the combo box selection separates the new document from every loaded file.
        FilesComboBox.SelectedItem = Nothing
        Me.SetGridDatasource(False, True, False)


    End Sub

    ''' <summary>
    ''' Handles the delete button inside a row. The row's DataContext must be exactly QuestionModel,
    ''' because a subclass fails the type test. Unlike btnDelete_Click, it removes the question
    ''' without renumbering.
    ''' </summary>
    Private Sub ButtonDelete_Click(sender As Object, e As RoutedEventArgs)
        Dim deleteButton = CType(sender, Button)
        If deleteButton.DataContext.[GetType]().Equals(GetType(QuestionModel)) Then
            Dim deleteModel = CType(deleteButton.DataContext, QuestionModel)
            Dim targetModel = CType(Me.datagrid.DataContext, QuestionnaireModel)
            targetModel.Questions.Remove(deleteModel)
        End If
    End Sub

    ''' <summary>
    ''' Copies the box text into the current model's Description only when the text is non-empty, so
    ''' clearing the box keeps the last description. The selection flag is set on every change.
    ''' </summary>
    Private Sub txtCompany_TextChanged(sender As Object, e As TextChangedEventArgs)

        Dim quest As QuestionnaireModel = CType(Me.DataContext, QuestionnaireModel)
        If Nz(txtCompany.Text, "") <> "" Then
            quest.Description = Me.txtCompany.Text
        End If
        Me.SetHasSelected(True)
    End Sub

    ''' <summary>
    ''' Like the other toolbar handlers below, it acts only when the grid's selected item is exactly
    ''' a QuestionModel, and it edits the model bound to the grid rather than the window's
    ''' DataContext.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs)
        If (Me.datagrid.SelectedItem IsNot Nothing) _
            AndAlso (GetType(QuestionModel).Equals(Me.datagrid.SelectedItem.GetType())) Then
            Dim delQuestion As QuestionModel = DirectCast(Me.datagrid.SelectedItem, QuestionModel)
            Dim targetModel = CType(Me.datagrid.DataContext, QuestionnaireModel)
            targetModel.Questions.Remove(delQuestion)
            ' The removed question is passed to levelReNumbering after removal, so the renumbering
            ' works from a question that is no longer in the list.
            targetModel.levelReNumbering(delQuestion)
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected question's level through the model's levelUpNumbering. The numbering
    ''' rules are in QuestionnaireModel.
    ''' </summary>
    Private Sub btnlevelUp_Click(sender As Object, e As RoutedEventArgs)

        If (Me.datagrid.SelectedItem IsNot Nothing) _
            AndAlso (GetType(QuestionModel).Equals(Me.datagrid.SelectedItem.GetType())) Then
            Dim selectedQuestion As QuestionModel = DirectCast(Me.datagrid.SelectedItem, QuestionModel)
            Dim targetModel = CType(Me.datagrid.DataContext, QuestionnaireModel)
            targetModel.levelUpNumbering(selectedQuestion)

        End If
    End Sub

    Private Sub btnlevelDown_Click(sender As Object, e As RoutedEventArgs)
        If (Me.datagrid.SelectedItem IsNot Nothing) _
           AndAlso (GetType(QuestionModel).Equals(Me.datagrid.SelectedItem.GetType())) Then
            Dim selectedQuestion As QuestionModel = DirectCast(Me.datagrid.SelectedItem, QuestionModel)
            Dim targetModel = CType(Me.datagrid.DataContext, QuestionnaireModel)

            targetModel.levelDownNumbering(selectedQuestion)

        End If
    End Sub

    ''' <summary>
    ''' Renumbers starting from the selected question without changing the list.
    ''' </summary>
    Private Sub btnrenumber_Click(sender As Object, e As RoutedEventArgs)
        If (Me.datagrid.SelectedItem IsNot Nothing) _
          AndAlso (GetType(QuestionModel).Equals(Me.datagrid.SelectedItem.GetType())) Then
            Dim selectedQuestion As QuestionModel = DirectCast(Me.datagrid.SelectedItem, QuestionModel)
            Dim targetModel = CType(Me.datagrid.DataContext, QuestionnaireModel)

            targetModel.levelReNumbering(selectedQuestion)

        End If
    End Sub

    ''' <summary>
    ''' Inserts an empty question directly after the selected one. With the selection at index 2,
    ''' the new question goes to index 3, the list is renumbered from the selected question, and the
    ''' new row becomes the selection.
    ''' </summary>
    Private Sub btnInsertBelow_Click(sender As Object, e As RoutedEventArgs)
        If (Me.datagrid.SelectedItem IsNot Nothing) _
         AndAlso (GetType(QuestionModel).Equals(Me.datagrid.SelectedItem.GetType())) Then
            Dim selectedQuestion As QuestionModel = DirectCast(Me.datagrid.SelectedItem, QuestionModel)
            Dim targetModel = CType(Me.datagrid.DataContext, QuestionnaireModel)
            Dim i As Integer = targetModel.Questions.IndexOf(selectedQuestion)
            targetModel.Questions.Insert(i + 1, New QuestionModel)
            targetModel.levelReNumbering(selectedQuestion)
            ' The text of the new question is set to empty after renumbering, so its text starts
            ' empty.
            targetModel.Questions(i + 1).QuestionText = ""
            Me.datagrid.SelectedItem = targetModel.Questions(i + 1)

        End If
    End Sub

    ''' <summary>
    ''' Inserts at the selected question's own index, which moves the selected question down one
    ''' place. Then it renumbers and selects the new empty question at that index.
    ''' </summary>
    Private Sub btnInsertAbove_Click(sender As Object, e As RoutedEventArgs)
        If (Me.datagrid.SelectedItem IsNot Nothing) _
         AndAlso (GetType(QuestionModel).Equals(Me.datagrid.SelectedItem.GetType())) Then

            Dim selectedQuestion As QuestionModel = DirectCast(Me.datagrid.SelectedItem, QuestionModel)
            Dim targetModel = CType(Me.datagrid.DataContext, QuestionnaireModel)
            Dim i As Integer = targetModel.Questions.IndexOf(selectedQuestion)

            targetModel.Questions.Insert(i, New QuestionModel)
            targetModel.levelReNumbering(selectedQuestion)
            targetModel.Questions(i).QuestionText = ""
            Me.datagrid.SelectedItem = targetModel.Questions(i)

        End If
    End Sub

    ''' <summary>
    ''' Marking the event handled stops the default context menu from opening on this text control.
    ''' </summary>
    Private Sub maintxt_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Called from an answer's context menu. The menu's DataContext is the answer that was clicked,
    ''' and the grid's selected item is taken as the question that owns it.
    ''' </summary>
    Private Sub btnInsertAboveInner_Click(sender As Object, e As RoutedEventArgs)

        Dim targetGrid = Me.datagrid
        Dim clickedItem = DirectCast(sender, MenuItem)
        Dim ctxMenu = TryCast(clickedItem.Parent, ContextMenu)
        If (targetGrid IsNot Nothing) AndAlso (targetGrid.SelectedItem IsNot Nothing) Then
            Dim selectedAnswer = DirectCast(ctxMenu.DataContext, AnswerModel)
            Dim selectedQuestion As QuestionModel = DirectCast(Me.datagrid.SelectedItem, QuestionModel)
            Dim i As Integer = selectedQuestion.Answers.IndexOf(selectedAnswer)
            ' IndexOf gives a negative value when the answer is not in the selected question's
            ' list, for example when the menu belongs to another row. Nothing is inserted then.
            If i < 0 Then Exit Sub
            ' Inserting at the answer's own index puts the new empty answer above it. The inner
            ' Insert Below handler uses i + 1 instead.
            selectedQuestion.Answers.Insert(i, New AnswerModel)


        End If
    End Sub

    Private Sub btnInsertBelowInner_Click(sender As Object, e As RoutedEventArgs)
        Dim targetGrid = Me.datagrid
        Dim clickedItem = DirectCast(sender, MenuItem)
        Dim ctxMenu = TryCast(clickedItem.Parent, ContextMenu)
        If (targetGrid IsNot Nothing) AndAlso (targetGrid.SelectedItem IsNot Nothing) Then
            Dim selectedAnswer = DirectCast(ctxMenu.DataContext, AnswerModel)
            Dim selectedQuestion As QuestionModel = DirectCast(Me.datagrid.SelectedItem, QuestionModel)
            Dim i As Integer = selectedQuestion.Answers.IndexOf(selectedAnswer)
            If i < 0 Then Exit Sub
            selectedQuestion.Answers.Insert(i + 1, New AnswerModel)


        End If
    End Sub
    ''' <summary>
    ''' Wraps the selected text of the current cell's editing TextBox in [b]...[/b]. Editing starts
    ''' first so the cell's editing template is in the visual tree before it is searched.
    ''' </summary>
    Private Sub btnBold_Click(sender As Object, e As RoutedEventArgs)
        Dim gridCell As Microsoft.Windows.Controls.DataGridCell
        Dim originalSource As Object = e.OriginalSource
        Dim targetGrid As Microsoft.Windows.Controls.DataGrid = Me.datagrid

        targetGrid.BeginEdit(e)
        e.Handled = True
        ' GetDataGridCell maps the grid's current cell to its cell container. If there is none,
        ' the method does nothing.
        gridCell = Me.GetDataGridCell(targetGrid.CurrentCell)

        If gridCell IsNot Nothing Then
            Dim children As Integer = VisualTreeHelper.GetChildrenCount(gridCell)
            For i As Integer = 0 To children - 1
                Dim child As DependencyObject
                Dim firstContentPresenter As ContentPresenter
                Dim secondContentPresenter As ContentPresenter
                Dim grd As Grid
                Dim obj As DependencyObject
                Dim txtpresenter As TextBox
                child = VisualTreeHelper.GetChild(gridCell, i)

                ' The cell's visual tree is expected to be Grid, then a ContentPresenter whose
                ' Content is a second ContentPresenter, then the editor as that presenter's first
                ' visual child. Children that are not Grids are skipped.
                If child.[GetType]() = GetType(Grid) Then
                    grd = DirectCast(child, Grid)

                    firstContentPresenter = DirectCast(grd.Children(0), ContentPresenter)
                    secondContentPresenter = DirectCast(firstContentPresenter.Content, ContentPresenter)
                    If VisualTreeHelper.GetChildrenCount(secondContentPresenter) > 0 Then
                        obj = VisualTreeHelper.GetChild(secondContentPresenter, 0)
                        ' A YesNoAnswer control keeps its TextBox four levels down along the first
                        ' child, so the search walks down four times before the type checks.
                        If TypeOf obj Is YesNoAnswer Then
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                        End If
                        If TypeOf obj Is UIElement Or TypeOf obj Is StackPanel Then
                            ' When the editor is a StackPanel, its first child is taken as the
                            ' control to format.
                            If TypeOf obj Is StackPanel Then
                                obj = VisualTreeHelper.GetChild(obj, 0)
                            End If
                            ' Focus goes to the found element even when it is not a TextBox. Text
                            ' changes only for a TextBox.
                            CType(obj, UIElement).Focus()
                            If TypeOf obj Is TextBox Then
                                txtpresenter = CType(obj, TextBox)
                                txtpresenter.TextWrapping = TextWrapping.Wrap
                                ' Replacing SelectedText puts the markup around the selection:
                                ' "abc" becomes "[b]abc[/b]". With no selection, an empty
                                ' "[b][/b]" pair is inserted at the caret.
                                txtpresenter.SelectedText = "[b]" & txtpresenter.SelectedText & "[/b]"
                                ' The caret moves to the end of the whole text, not just past the
                                ' inserted tags.
                                txtpresenter.CaretIndex = txtpresenter.Text.Length
                            End If
                        End If

                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Uses the same cell search as btnBold_Click and appends a [br] marker after the selection, so
    ''' a selected "abc" becomes "abc[br]".
    ''' </summary>
    Private Sub btnBR_Click(sender As Object, e As RoutedEventArgs)
        Dim gridCell As Microsoft.Windows.Controls.DataGridCell
        Dim originalSource As Object = e.OriginalSource
        Dim targetGrid As Microsoft.Windows.Controls.DataGrid = Me.datagrid

        targetGrid.BeginEdit(e)
        e.Handled = True
        gridCell = Me.GetDataGridCell(targetGrid.CurrentCell)

        If gridCell IsNot Nothing Then
            Dim children As Integer = VisualTreeHelper.GetChildrenCount(gridCell)
            For i As Integer = 0 To children - 1
                Dim child As DependencyObject
                Dim firstContentPresenter As ContentPresenter
                Dim secondContentPresenter As ContentPresenter
                Dim grd As Grid
                Dim obj As DependencyObject
                Dim txtpresenter As TextBox
                child = VisualTreeHelper.GetChild(gridCell, i)

                If child.[GetType]() = GetType(Grid) Then
                    grd = DirectCast(child, Grid)

                    firstContentPresenter = DirectCast(grd.Children(0), ContentPresenter)
                    secondContentPresenter = DirectCast(firstContentPresenter.Content, ContentPresenter)
                    If VisualTreeHelper.GetChildrenCount(secondContentPresenter) > 0 Then
                        obj = VisualTreeHelper.GetChild(secondContentPresenter, 0)
                        If TypeOf obj Is YesNoAnswer Then
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                        End If
                        If TypeOf obj Is UIElement Or TypeOf obj Is StackPanel Then
                            If TypeOf obj Is StackPanel Then
                                obj = VisualTreeHelper.GetChild(obj, 0)
                            End If
                            CType(obj, UIElement).Focus()
                            If TypeOf obj Is TextBox Then
                                txtpresenter = CType(obj, TextBox)
                                txtpresenter.TextWrapping = TextWrapping.Wrap
                                txtpresenter.SelectedText = txtpresenter.SelectedText & "[br]"
                                txtpresenter.CaretIndex = txtpresenter.Text.Length
                            End If
                        End If

                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the same cell search as btnBold_Click and wraps the selection in [u]...[/u].
    ''' </summary>
    Private Sub btnUnderline_Click(sender As Object, e As RoutedEventArgs)
        Dim gridCell As Microsoft.Windows.Controls.DataGridCell
        Dim originalSource As Object = e.OriginalSource
        Dim targetGrid As Microsoft.Windows.Controls.DataGrid = Me.datagrid

        targetGrid.BeginEdit(e)
        e.Handled = True
        gridCell = Me.GetDataGridCell(targetGrid.CurrentCell)

        If gridCell IsNot Nothing Then
            Dim children As Integer = VisualTreeHelper.GetChildrenCount(gridCell)
            For i As Integer = 0 To children - 1
                Dim child As DependencyObject
                Dim firstContentPresenter As ContentPresenter
                Dim secondContentPresenter As ContentPresenter
                Dim grd As Grid
                Dim obj As DependencyObject
                Dim txtpresenter As TextBox
                child = VisualTreeHelper.GetChild(gridCell, i)

                If child.[GetType]() = GetType(Grid) Then
                    grd = DirectCast(child, Grid)

                    firstContentPresenter = DirectCast(grd.Children(0), ContentPresenter)
                    secondContentPresenter = DirectCast(firstContentPresenter.Content, ContentPresenter)
                    If VisualTreeHelper.GetChildrenCount(secondContentPresenter) > 0 Then
                        obj = VisualTreeHelper.GetChild(secondContentPresenter, 0)
                        If TypeOf obj Is YesNoAnswer Then
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                        End If
                        If TypeOf obj Is UIElement Or TypeOf obj Is StackPanel Then
                            If TypeOf obj Is StackPanel Then
                                obj = VisualTreeHelper.GetChild(obj, 0)
                            End If
                            CType(obj, UIElement).Focus()
                            If TypeOf obj Is TextBox Then
                                txtpresenter = CType(obj, TextBox)
                                txtpresenter.TextWrapping = TextWrapping.Wrap
                                txtpresenter.SelectedText = "[u]" & txtpresenter.SelectedText & "[/u]"
                                txtpresenter.CaretIndex = txtpresenter.Text.Length
                            End If
                        End If

                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the same cell search as btnBold_Click and wraps the selection in [i]...[/i].
    ''' </summary>
    Private Sub btnItalic_Click(sender As Object, e As RoutedEventArgs)
        Dim gridCell As Microsoft.Windows.Controls.DataGridCell
        Dim originalSource As Object = e.OriginalSource
        Dim targetGrid As Microsoft.Windows.Controls.DataGrid = Me.datagrid

        targetGrid.BeginEdit(e)
        e.Handled = True
        gridCell = Me.GetDataGridCell(targetGrid.CurrentCell)

        If gridCell IsNot Nothing Then
            Dim children As Integer = VisualTreeHelper.GetChildrenCount(gridCell)
            For i As Integer = 0 To children - 1
                Dim child As DependencyObject
                Dim firstContentPresenter As ContentPresenter
                Dim secondContentPresenter As ContentPresenter
                Dim grd As Grid
                Dim obj As DependencyObject
                Dim txtpresenter As TextBox
                child = VisualTreeHelper.GetChild(gridCell, i)

                If child.[GetType]() = GetType(Grid) Then
                    grd = DirectCast(child, Grid)

                    firstContentPresenter = DirectCast(grd.Children(0), ContentPresenter)
                    secondContentPresenter = DirectCast(firstContentPresenter.Content, ContentPresenter)
                    If VisualTreeHelper.GetChildrenCount(secondContentPresenter) > 0 Then
                        obj = VisualTreeHelper.GetChild(secondContentPresenter, 0)
                        If TypeOf obj Is YesNoAnswer Then
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                            obj = VisualTreeHelper.GetChild(obj, 0)
                        End If
                        If TypeOf obj Is UIElement Or TypeOf obj Is StackPanel Then
                            If TypeOf obj Is StackPanel Then
                                obj = VisualTreeHelper.GetChild(obj, 0)
                            End If
                            CType(obj, UIElement).Focus()
                            If TypeOf obj Is TextBox Then
                                txtpresenter = CType(obj, TextBox)
                                txtpresenter.TextWrapping = TextWrapping.Wrap
                                txtpresenter.SelectedText = "[i]" & txtpresenter.SelectedText & "[/i]"
                                txtpresenter.CaretIndex = txtpresenter.Text.Length
                            End If
                        End If

                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes the context-menu answer from the selected question. Any exception, such as a failed
    ''' cast when the selected item is not a QuestionModel, is caught and ignored, so the click does
    ''' nothing.
    ''' </summary>
    Private Sub btnDeleteInner_Click(sender As Object, e As RoutedEventArgs)
        Dim targetGrid = Me.datagrid
        Dim clickedItem = DirectCast(sender, MenuItem)
        Dim ctxMenu = TryCast(clickedItem.Parent, ContextMenu)
        If (targetGrid IsNot Nothing) AndAlso (targetGrid.SelectedItem IsNot Nothing) Then
            Try
                Dim selectedAnswer = DirectCast(ctxMenu.DataContext, AnswerModel)
                Dim selectedQuestion As QuestionModel = DirectCast(Me.datagrid.SelectedItem, QuestionModel)
                selectedQuestion.Answers.Remove(selectedAnswer)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' returns a row of the grid.
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <returns></returns>
    Public Function GetDataGridRows(grid As Microsoft.Windows.Controls.DataGrid) As Microsoft.Windows.Controls.DataGridRow
        ' Only items whose row container has already been generated give a row. Items without a
        ' container give Nothing from ContainerFromItem and are skipped, so the result is the
        ' first generated row in item order, or Nothing.
        Dim itemsSource As System.Collections.IEnumerable = grid.ItemsSource
        If itemsSource Is Nothing Then Return Nothing

        For Each item As Object In itemsSource

            Dim row As Microsoft.Windows.Controls.DataGridRow = TryCast(grid.ItemContainerGenerator.ContainerFromItem(item), Microsoft.Windows.Controls.DataGridRow)
            If row IsNot Nothing Then
                Return row

            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs while the window closes: it saves the combo box's file list, then decides about saving
    ''' and the autosave file. Setting e.Cancel keeps the window open.
    ''' </summary>
    Private Sub MetroWindow_Closing(sender As Object, e As CancelEventArgs)
        Dim l = New List(Of String)

        ' Each combo box item is cast to FileName, and only its file name goes to isolated storage
        ' for the next session.
        For Each fileEntry As FileName In FilesComboBox.Items
            l.Add(fileEntry.GetFileName)
        Next
        WriteIsolatedStorageFiles(l)

        Dim currentModel As QuestionnaireModel = CType(Me.DataContext, QuestionnaireModel)
        ' For a description D, the file is MyDocuments\Velrifen\$autosave + normalize(D) + .qq. It
        ' is deleted on every close unless the user cancels below.
        Dim selectedAutoSaveName As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Velrifen", "$autosave" & normalize(currentModel.Description) & ".qq")
        ' The save prompt appears only for unsaved changes in a model that is not archived.
        ' Otherwise the Else branch deletes the current autosave file without asking.
        If _hasChanged And currentModel.QuestionnaireMode <> ModeTypes.ArchiveMode Then
            Dim question As String = TranslateHelper.Translate(TranslationConstants.TXT_QUES_SAVE_MSG, selectedlanguage, "Do you want to save changes in current document ?")
            Dim title As String = TranslateHelper.Translate(TranslationConstants.TXT_QUES_SAVE_TITLE, selectedlanguage, "Save changes")
            Dim choice As MsgBoxResult = QCMsgBoxQ(question, title, DisplayTypes.DisplayYesNo)
            ' Yes and No both delete the current autosave before any save. Cancel keeps it,
            ' because the window stays open.
            If choice <> MsgBoxResult.Cancel Then DeleteFile(selectedAutoSaveName, "QUIT QC")
            If choice = MsgBoxResult.Yes Then

                ' Saving follows the same rule as in NewMenuItem_Click: without a database,
                ' answers or the questionnaire go to a file depending on _isAnswerMode, and with a
                ' database the whole questionnaire is saved there.
                If LocalSettings.enableDB = False Then
                    If Me._isAnswerMode Then
                        Me.SaveAsAnswers(False, Nothing)
                    Else
                        Me.SaveAsQuestionnair(False, Nothing)
                    End If
                Else
                    saveQuestionnaireToDataBase(True)
                End If
                ' The database connection is closed only in the Yes branch, after the save.
                DBLayer.close_connection()

                Dim files As String() = System.IO.Directory.GetFiles(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Velrifen"))
                For i = 0 To files.Length - 1
                    ' Removes every file in the Velrifen folder whose path contains "$autosave".
                    ' This covers autosaves of other questionnaires too, not just the current one.
                    If files(i).Contains("$autosave") Then
                        System.IO.File.Delete(files(i))
                    End If
                Next


            ElseIf choice = MsgBoxResult.Cancel Then
                e.Cancel = True

            End If
            ' The answer-changed flag is reset after Yes or No. After Cancel it is kept, because
            ' the window stays open.
            If choice <> MsgBoxResult.Cancel Then QuestionModel.answerChanged = False
        Else
            DeleteFile(selectedAutoSaveName, "QUIT QC")
        End If


    End Sub

#End Region


End Class
