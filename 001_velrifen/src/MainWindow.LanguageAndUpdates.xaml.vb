Imports System.Security.Principal
Imports System.Globalization
Imports System.Web.Services
Imports System.IO.IsolatedStorage
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Xml.Serialization
Imports velrifen.ws

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' Reads the "Ques" file from the per-user, per-assembly isolated store and returns one entry
    ''' per line, in file order. It must use the same scope and file name as
    ''' WriteIsolatedStorageFiles so that it sees what was written. Any failure is swallowed, such
    ''' as a missing file on first run, which FileMode.Open throws on. The caller then gets the
    ''' lines read before the failure, often an empty list.
    ''' </summary>
    Private Function ReadIsolatedStorageFiles() As List(Of String)
        Dim retlist As New List(Of String)

        Try
            ' Get the isloated storage
            Dim storeUserAssembly As IsolatedStorageFile = _
                                   IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or IsolatedStorageScope.Assembly,
                                                                Nothing, Nothing)


            ' Create a new isolated storage stream
            Using isoStream As _
            New IsolatedStorageFileStream("Ques", FileMode.Open, storeUserAssembly)

                Dim line As String
                Dim sr As New StreamReader(isoStream)
                line = sr.ReadLine

                ' ReadLine returns Nothing only at end of stream, so an empty line in the file is
                ' kept as an empty entry.
                While (line IsNot Nothing)
                    retlist.Add(line)
                    line = sr.ReadLine
                End While
                sr.Close()

            End Using
        Catch ex As Exception

        End Try

        Return retlist

    End Function

    ''' <summary>
    ''' Writes the list to the same isolated-storage file that ReadIsolatedStorageFiles reads.
    ''' FileMode.Create truncates or creates the file, so the stored list is exactly the one passed
    ''' in, with nothing kept from earlier runs. Errors are ignored and leave no message.
    ''' </summary>
    Private Sub WriteIsolatedStorageFiles(list As List(Of String))
        Try
            ' Get the isloated storage
            Dim storeUserAssembly As IsolatedStorageFile = _
                                   IsolatedStorageFile.GetStore(IsolatedStorageScope.User Or
                                                                IsolatedStorageScope.Assembly, Nothing, Nothing)

            ' Create a new isolated storage stream
            Using isoStream As _
            New IsolatedStorageFileStream("Ques", FileMode.Create, storeUserAssembly)

                Dim sw As New StreamWriter(isoStream)
                For Each item In list
                    ' Entries are lower-cased, so "C:\Data\Q1.qq" is stored as "c:\data\q1.qq".
                    ' This matches the lower-cased paths the file loaders keep in loadedFiles.
                    sw.WriteLine(item.ToLower)
                Next

                ' Closing the writer flushes its buffered lines into the stream before Using
                ' disposes the stream. Without it the last lines could be lost.
                sw.Close()
            End Using



        Catch ex As Exception

        End Try

    End Sub

#Region "quick helper functions"

    ' SHOULD BE CALLED ON LANGAUGE CHANGE

    Private Sub TranslateForm()
        '// ======Translate Menu Buttons ==========
        mbFile.Header = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_FILE, selectedlanguage, "File")

        mbHelpinner.Header = TranslateHelper.Translate(TranslationConstants.HELP_MENU, selectedlanguage, "File")

        mbDownLoadTemplates.Header = TranslateHelper.Translate(TranslationConstants.DOWNLOADTEMPLATES_MENU, selectedlanguage, "File")

        mbSaveQuestionnairetodb.Header = TranslateHelper.Translate(TranslationConstants.MENU_SAVE_DATABASE, selectedlanguage, "Save in Database")

        mbSaveQuestionnairetodbQQ.Header = TranslateHelper.Translate(TranslationConstants.MENU_SAVE_DATABASE_QQ, selectedlanguage, "Save into Database w/o answers (QQ)")

        mbSurvey.Header = TranslateHelper.Translate(TranslationConstants.Survey_MENU, selectedlanguage, "Survey")
        mbMaintainpartner.Header = TranslateHelper.Translate(TranslationConstants.MAINTAINPARTNER_MENU, selectedlanguage, "Partner")
        mbDisplayquestion.Header = TranslateHelper.Translate(TranslationConstants.DISPLAYQUESTION_MENU, selectedlanguage, "Question")
        mbDisplayDetails.Header = TranslateHelper.Translate(TranslationConstants.DISPLAYDETALS_MENU, selectedlanguage, "Details")
        mbImportPDF.Header = TranslateHelper.Translate(TranslationConstants.IMPORT_MENU, selectedlanguage, "Import answer files [*.PDF / *.QQA]")
        mbManagesurvey.Header = TranslateHelper.Translate(TranslationConstants.MANAGESURVEY_MENU, selectedlanguage, "ManageSurvey")

        mbHelp.Header = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_HELP, selectedlanguage, "?")

        mbActivation.Header = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_ACTIVATION, selectedlanguage, "Activation")
        mbNewQuestionnaire.Text = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_NEW_QUESTIONNAIR, selectedlanguage, "New Questionnaire")
        mbOpenQuestionnaire.Text = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_OPEN_QUESTIONNAIR, selectedlanguage, "Open Questionnaire")
        mbSaveQuestionnaire.Header = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_SAVE_QUESTIONNAIR, selectedlanguage, "Save Questionnaire to file")

        mbSaveQuestionnaireGroup.Header = TranslateHelper.Translate(TranslationConstants.SAVEQUESTIONNAIRE_MENU, selectedlanguage, "Save Questionnaire")
        mbPrintForm.Text = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_PRINT, selectedlanguage, "Print")
        mbbtnSaveQuestionnaireAndSendEmail.Text = TranslateHelper.Translate(TranslationConstants.MENU_SAVEQ_OUTLOOK, selectedlanguage, "Save Answers and E mail file by Outlook")

        ' Both settings menus use the same key, MENU_BUTTON_SETTINGS2, so they always show
        ' identical text.
        mbSettings.Header = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_SETTINGS2, selectedlanguage, "Settings")
        mbSettings2.Header = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_SETTINGS2, selectedlanguage, "Settings")

        mbExit.Text = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_EXIT, selectedlanguage, "Exit")

        mbRL.Header = TranslateHelper.Translate(TranslationConstants.REQUST_LK, selectedlanguage, "Request License Key")
        '// Translate Questionair Load Area

        lblName.Text = TranslateHelper.Translate(TranslationConstants.LABEL_TITEL, selectedlanguage, "Titel :")
        lblOpen.Text = TranslateHelper.Translate(TranslationConstants.LABEL_OPEN, selectedlanguage, "Open :")

        lblOpenFor.Text = TranslateHelper.Translate(TranslationConstants.LABEL_OPEN_FOR, selectedlanguage, "Open For")
        lblButtonString1.Text = TranslateHelper.Translate(TranslationConstants.LABEL_ADOPT_ANSWER_FROM, selectedlanguage, "Adopt")
        lblButtonString2.Text = TranslateHelper.Translate(TranslationConstants.LABEL_EXISTING_QUESTIONNAIRES, selectedlanguage, "answers")

        txtblk_saveyour.Text = TranslateHelper.Translate(TranslationConstants.TEXT_SAVEYOUR, selectedlanguage, "Save your")
        txtblk_answers.Text = TranslateHelper.Translate(TranslationConstants.TEXT_ANSWERS, selectedlanguage, "answers")


        '//----- Gridview ------------------

        gcQuestionId.Header = TranslateHelper.Translate(TranslationConstants.MENU_GC_QUESTION_ID, selectedlanguage, "Question Id")
        gcQuestionText.Header = TranslateHelper.Translate(TranslationConstants.MENU_GC_QUESTION_TEXT, selectedlanguage, "Question Text")
        gcBehaviourType.Header = TranslateHelper.Translate(TranslationConstants.MENU_GC_BEHAVIOUR_TYPE, selectedlanguage, "Behaviour Type")
        gcAnswer.Header = TranslateHelper.Translate(TranslationConstants.MENU_GC_ANSWER, selectedlanguage, "Answer")
        '//----- Setting Section
        mbSetting.Header = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_SETTINGS, selectedlanguage, "Settings")
        txtButtonCaption.Text = TranslateHelper.Translate(TranslationConstants.TXT_EDIT, selectedlanguage, "Edit")


        ' New ToolTip objects are built on every call, so a language change also retranslates the
        ' tooltips. Calling TranslateForm after the showTooltips setting changes switches them on
        ' or off.
        If LocalSettings.showTooltips = True Then

            Dim ToolTip1 As New ToolTip
            Dim ToolTip2 As New ToolTip
            Dim ToolTip3 As New ToolTip
            Dim ToolTip4 As New ToolTip
            Dim ToolTip5 As New ToolTip
            Dim ToolTip6 As New ToolTip
            Dim ToolTip7 As New ToolTip

            ' The tooltip calls pass only the key, unlike the headers above, which also pass
            ' selectedlanguage and a fallback text.
            ToolTip1.Content = TranslateHelper.Translate(TranslationConstants.TOOLTIP_MAINWINDOW_LANGUAGEBUTTON)
            LangCombo.ToolTip = ToolTip1

            ToolTip2.Content = TranslateHelper.Translate(TranslationConstants.TOOLTIP_MAINWINDOW_ANSWEREDIT)
            btnOpenForAnswer.ToolTip = ToolTip2

            ToolTip3.Content = TranslateHelper.Translate(TranslationConstants.TOOLTIP_MAINWINDOW_ADOPTANSWERS)
            btnAdoptAnswer.ToolTip = ToolTip3

            ToolTip4.Content = TranslateHelper.Translate(TranslationConstants.TOOLTIP_MAINWINDOW_SAVE_ANSWERS)
            btnSaveYAnswer.ToolTip = ToolTip4

            ToolTip5.Content = TranslateHelper.Translate(TranslationConstants.TOOLTIP_MAINWINDOW_SAVE_QUESTIONNAIRE)
            mbSaveQuestionnaire.ToolTip = ToolTip5

            ToolTip6.Content = TranslateHelper.Translate(TranslationConstants.TOOLTIP_MAINWINDOW_MAIL_QUESTIONNAIRE)
            btnSaveQuestionnaireAndSendEmail.ToolTip = ToolTip6

            ToolTip7.Content = TranslateHelper.Translate(TranslationConstants.TOOLTIP_MAINWINDOW_DATABASE_QUESTIONNAIRE)
            mbSaveQuestionnairetodb.ToolTip = ToolTip7

        Else
            ' The same seven controls are cleared as are set in the other branch, so no tooltip is
            ' left behind when the setting is off.
            LangCombo.ToolTip = Nothing
            btnOpenForAnswer.ToolTip = Nothing
            btnAdoptAnswer.ToolTip = Nothing
            btnSaveYAnswer.ToolTip = Nothing
            mbSaveQuestionnaire.ToolTip = Nothing
            btnSaveQuestionnaireAndSendEmail.ToolTip = Nothing
            mbSaveQuestionnairetodb.ToolTip = Nothing

        End If
        Try
            ' Refresh regenerates the grid's item views so they are redrawn. WPF throws if the
            ' grid is in the middle of an edit, and that error is ignored here.
            datagrid.Items.Refresh()
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' The single-letter help browser choice is saved at once. It is later passed to FormActivation
    ''' and FormRequestTestAccount as their last argument.
    ''' </summary>
    Private Sub mbInternal_Click(sender As Object, e As RoutedEventArgs)
        LocalSettings.helpbrowser = "I"
        LocalSettings.Save()
    End Sub

    Private Sub mbExternal_Click(sender As Object, e As RoutedEventArgs)
        LocalSettings.helpbrowser = "E"
        LocalSettings.Save()
    End Sub

    Private Sub PrintWithPrinter(sender As Object, e As RoutedEventArgs)
        MsgBox("Disabled")

    End Sub

#End Region


    ''' <summary>
    ''' Maps the QMLanguage code to a number. "DE" gives 2, "EN" gives 1, and anything else,
    ''' including Nothing or a lower-case "de", also gives 1, because the comparison is
    ''' case-sensitive.
    ''' </summary>
    Public Function GetLanguageQM() As Integer

        Dim language As String
        language = QMLanguage


        If language = "DE" Then
            Return 2
        ElseIf language = "EN" Then
            Return 1
        Else
            Return 1
        End If

    End Function

    Public Function GetLanguageQMstr() As String

        Return QMLanguage


    End Function


    ''' <summary>
    ''' Returns the UI language number, 1 or 2. A stored LANGUAGE value that parses to 1 or 2 is
    ''' returned as it is. Otherwise the host culture decides, and the choice is saved so that later
    ''' calls take the first path.
    ''' </summary>
    Public Shared Function GetLanguage() As Integer

        Dim languageNumber As Integer = 0

        Dim lang As String
        lang = LocalSettings.LANGUAGE


        ' OLD STUFF without language selection
        If Integer.TryParse(lang, languageNumber) Then
            ' Example: a stored "2" returns 2. A stored "3" or an empty value falls through, and
            ' on a German host culture 2 is stored and returned.
            If languageNumber = 1 Or languageNumber = 2 Then
                Return languageNumber
            End If
        End If

        ' take host culture

        If CultureInfo.CurrentCulture.TwoLetterISOLanguageName.ToLower = "en" Then
            LocalSettings.LANGUAGE = 1
            LocalSettings.Save()
            Return 1
        Else
            LocalSettings.LANGUAGE = 2
            LocalSettings.Save()
            Return 2
        End If

    End Function


    Private Sub btnMinimize_Click(sender As Object, e As RoutedEventArgs) Handles btnMinimize.Click
        Me.WindowState = Windows.WindowState.Minimized
    End Sub

    ''' <summary>
    ''' Restores the bounds that btnMaximize_Click recorded in rLeft, rTop, rWidth and rHeight.
    ''' Exactly one of the maximize and restore buttons is visible at a time, so this normally runs
    ''' after a maximize.
    ''' </summary>
    Private Sub btnRestore_Click(sender As Object, e As RoutedEventArgs) Handles btnRestore.Click

        Me.WindowState = Windows.WindowState.Normal
        Me.Left = rLeft
        Me.Top = rTop
        Me.RenderSize = New Size(rWidth, rHeight)
        btnRestore.Visibility = Visibility.Collapsed
        btnMaximize.Visibility = Visibility.Visible

    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        ' Settings are saved before Close. Close raises MetroWindow_Closing, which may still
        ' cancel the close.
        LocalSettings.Save()
        Close()
    End Sub

    Private Sub btnMaximize_Click(sender As Object, e As RoutedEventArgs) Handles btnMaximize.Click

        ' The normal-size bounds must be read before WindowState changes, since afterwards these
        ' properties describe the maximized window.
        rLeft = Me.Left
        rTop = Me.Top

        rWidth = Me.ActualWidth
        rHeight = Me.ActualHeight
        btnMaximize.Visibility = Visibility.Collapsed
        btnRestore.Visibility = Visibility.Visible
        Me.WindowState = WindowState.Maximized

    End Sub


    ''' <summary>
    ''' Checks whether the current Windows identity is in the built-in Administrators role. Any
    ''' failure returns False, so callers treat an error as non-administrator.
    ''' </summary>
    Public Function IsUserAdministrator() As Boolean
        Try
            Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()
            Dim principal As WindowsPrincipal = New WindowsPrincipal(identity)
            Return principal.IsInRole(WindowsBuiltInRole.Administrator)
        Catch ex As UnauthorizedAccessException
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' File associations are written under HKEY_CLASSES_ROOT, which needs administrator rights, so
    ''' non-admin users skip this step. Registry errors are ignored.
    ''' </summary>
    Private Sub AssociateFiles()
        Try
            If IsUserAdministrator() Then
                AssociateFile(".qqa", System.Reflection.Assembly.GetExecutingAssembly.Location)
                AssociateFile(".qq", System.Reflection.Assembly.GetExecutingAssembly.Location)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Registers an extension to open with exePath. For ".qq" the key HKCR\.qq gets the default
    ''' value "qq", and HKCR\qq\shell\open\command gets "&lt;exePath&gt;" "%l". The quotes keep
    ''' paths with spaces intact, and %l passes the long file name.
    ''' </summary>
    Private Shared Sub AssociateFile(extension As String, exePath As String)
        ' An extension given without the dot, such as "qqa", is normalised to ".qqa" before the
        ' registry keys are built.
        If Not extension.StartsWith(".") Then
            extension = "." & extension
        End If
        ' Drops the leading dot, so ".qqa" becomes the class key "qqa".
        Dim executableKey As String = extension.Substring(1, extension.Length - 1)
        My.Computer.Registry.ClassesRoot.CreateSubKey(extension).SetValue("", executableKey, RegistryValueKind.String)
        My.Computer.Registry.ClassesRoot.CreateSubKey(executableKey & "\shell\open\command").SetValue("", """" & exePath & """ ""%l"" ", RegistryValueKind.String)
    End Sub

    ''' <summary>
    ''' Opens the activation dialog and re-reads the enabled features only when the dialog reports
    ''' the product as active. Any error is shown through QCMsgBox.
    ''' </summary>
    Private Sub mbActivation_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim activation As New FormActivation(selectedlanguage, LocalSettings.helpURL, helpFlag, LocalSettings.helpbrowser)
            activation.ShowDialog()
            If activation.isactive = True Then
                readFeatures()

            End If
        Catch ex As Exception
            QCMsgBox(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' After the request dialog closes, each contact field is copied back only when the stored
    ''' value is Nothing or empty, so details already in LocalSettings are never overwritten.
    ''' </summary>
    Private Sub mbRequestLK_Click(sender As Object, e As RoutedEventArgs)
        Dim activation As New FormRequestTestAccount(selectedlanguage, LocalSettings.helpURL, helpFlag, LocalSettings.helpbrowser, LocalSettings.company, LocalSettings.username, LocalSettings.telephone, LocalSettings.email)
        activation.ShowDialog()
        If LocalSettings.company Is Nothing Or LocalSettings.company = "" Then
            LocalSettings.company = activation.comp
        End If
        If LocalSettings.username Is Nothing Or LocalSettings.username = "" Then
            LocalSettings.username = activation.nam
        End If
        If LocalSettings.telephone Is Nothing Or LocalSettings.telephone = "" Then
            LocalSettings.telephone = activation.tel
        End If
        If LocalSettings.email Is Nothing Or LocalSettings.email = "" Then
            LocalSettings.email = activation.email
        End If
        LocalSettings.Save()
    End Sub

    ''' <summary>
    ''' Records the program's folder in a current-user registry value, then hands over to a starter
    ''' program and ends this process with End. If no starter exists, it offers to download one by
    ''' looking it up in dependencies.xml under updatelink. Any exception along the way shows
    ''' "Update failed.".
    ''' </summary>
    Private Sub mbUpdateClick(sender As Object, e As RoutedEventArgs)
        Try
            Dim location = System.IO.Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName)
            Dim versionkey As Microsoft.Win32.RegistryKey
            ' OpenSubKey with True opens the key for writing and returns Nothing when it does not
            ' exist, in which case the key is created.
            versionkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\telmedor\velrifen\locationr", True)
            If IsNothing(versionkey) Then
                versionkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\telmedor\velrifen\locationr")
            End If
            versionkey.SetValue("location", location)
            versionkey.Close()
            versionkey.Dispose()
            Dim path = location

            ' starter.exe is copied to starter2.exe, overwriting it, before the original is
            ' deleted, so a copy of the starter remains even if the delete fails.
            If (IO.File.Exists(IO.Path.Combine(path, "starter.exe"))) Then
                IO.File.Copy(IO.Path.Combine(path, "starter.exe"), IO.Path.Combine(path, "starter2.exe"), True)
                IO.File.Delete(IO.Path.Combine(path, "starter.exe"))
                ' End terminates the process immediately after launching the starter. The window's
                ' Closing handler does not run, so no save prompt appears.
                Process.Start(IO.Path.Combine(path, "starter2.exe"))
                End
            ElseIf (IO.File.Exists(IO.Path.Combine(path, "starter2.exe"))) Then
                Process.Start(IO.Path.Combine(path, "starter2.exe"))
                End
            Else
                If (MsgBox(TranslateHelper.Translate(TranslationConstants.STARTER_NOT_FOUND_DOWNLOAD, selectedlanguage, "Starter not found. Download now?"), MsgBoxStyle.YesNo, TranslateHelper.Translate(TranslationConstants.STARTER_NOT_FOUND, selectedlanguage, "Starter not found.")) = MsgBoxResult.Yes) Then
                    Dim client As New System.Net.WebClient
                    ' updatelink is joined to file names by plain concatenation, so it must
                    ' already end with a path separator.
                    client.DownloadFile(LocalSettings.updatelink & "dependencies.xml", IO.Path.Combine(path, "dependencies.xml"))

                    Dim dependenciesList As New List(Of DependencyInfo)
                    Dim reader As New IO.StreamReader(IO.Path.Combine(path, "dependencies.xml"))
                    Dim deserializer As _
                      New XmlSerializer(dependenciesList.GetType)
                    ' Finally closes the reader even when deserialization fails. The exception
                    ' still reaches the outer Catch and shows "Update failed.".
                    Try
                        dependenciesList =
                          CType(deserializer.Deserialize(reader),
                                List(Of DependencyInfo))
                    Finally
                        reader.Close()
                    End Try

                    For i = 0 To dependenciesList.Count - 1
                        ' The file name is matched case-insensitively, and the first match wins
                        ' because End stops the process. The entry's AliasName is the file
                        ' actually downloaded.
                        If (dependenciesList(i).FileName.ToLower = "qcstarter.exe") Then
                            client.DownloadFile(LocalSettings.updatelink & dependenciesList(i).AliasName, IO.Path.Combine(path, "starter2.exe"))
                            Process.Start(IO.Path.Combine(path, "starter2.exe"))
                            End
                        End If
                    Next

                    ' Reached only when no entry in dependencies.xml matched. OK hands the direct
                    ' download address to the shell through Process.Start.
                    If (MsgBox(TranslateHelper.Translate(TranslationConstants.ERROR_DOWNLOADING_STARTER, selectedlanguage, "Error downloading starter."), MsgBoxStyle.OkCancel, TranslateHelper.Translate(TranslationConstants.DOWNLOAD_ERROR, selectedlanguage, "Download error.")) = MsgBoxResult.Ok) Then
                        System.Diagnostics.Process.Start(LocalSettings.updatelink & "QCstarter.exe")
                    End If
                End If
            End If

        Catch ex As Exception
            QCMsgBox(TranslateHelper.Translate(TranslationConstants.UPDATE_FAILED, selectedlanguage, "Update failed."), LogTypes.LogTypeError)
        End Try
    End Sub


    ''' <summary>
    ''' Help is shown through FormActivation with helpFlag, which the file loaders set to "#answer"
    ''' in answer mode.
    ''' </summary>
    Private Sub mbHelp_Click(sender As Object, e As RoutedEventArgs)
        Dim activation As New FormActivation(selectedlanguage, LocalSettings.helpURL, helpFlag, LocalSettings.helpbrowser)
        activation.showHelp(helpFlag)
    End Sub

    Private Sub DataGridCell_PreviewMouseLeftButtonDown(
            ByVal sender As Object,
            ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' The sender is assumed to be a DataGridCell. Any other sender fails this cast.
        openCellForEdit(CType(sender, Microsoft.Windows.Controls.DataGridCell))
    End Sub

    ''' <summary>
    ''' On the first mouse-down, an editable cell that is not already editing gets focus and
    ''' selection. This skips the separate click that is otherwise needed to select before editing.
    ''' </summary>
    Private Sub openCellForEdit(ByVal cell As Microsoft.Windows.Controls.DataGridCell)
        If (cell IsNot Nothing) AndAlso
        (Not cell.IsEditing) AndAlso
        (Not cell.IsReadOnly) Then
            If Not cell.IsFocused Then
                cell.Focus()
            End If
            Dim dataGrid = FindVisualParent(Of Microsoft.Windows.Controls.DataGrid)(cell)
            If dataGrid IsNot Nothing Then
                ' In the Cell and CellOrRowHeader selection units the cell itself is selected. In
                ' FullRow mode the enclosing row is selected instead.
                If dataGrid.SelectionUnit <> Microsoft.Windows.Controls.DataGridSelectionUnit.FullRow Then
                    If Not cell.IsSelected Then
                        cell.IsSelected = True
                    End If
                Else
                    Dim row = FindVisualParent(Of Microsoft.Windows.Controls.DataGridRow)(cell)
                    If row IsNot Nothing AndAlso Not row.IsSelected Then
                        row.IsSelected = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks up the visual tree from element, which is checked first, and returns the nearest node
    ''' of type T. Nothing is returned when the root is reached or an ancestor is not a UIElement.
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
    ''' After the settings dialog closes, the language is reloaded from LocalSettings and the form
    ''' is retranslated. The database features are then re-applied to reflect any changed settings.
    ''' </summary>
    Private Sub mbSettingForm_Click(sender As Object, e As RoutedEventArgs)
        Dim configform As New ConfigForm(productClass)
        configform.ShowDialog()
        selectedlanguage = LocalSettings.LANGUAGE
        TranslateForm()
        databaseFeatures()
        configform.Close()
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As RoutedEventArgs)
        splashScreen = New SplashScreen ' a splash closes when it is done, and a closed window can't show again
        ' Removing before adding guarantees a single subscription. On a fresh instance the removal
        ' does nothing.
        RemoveHandler splashScreen.DownloadTemplatesDone, AddressOf splashScreen_DownloadTemplatesDone
        AddHandler splashScreen.DownloadTemplatesDone, AddressOf splashScreen_DownloadTemplatesDone
        splashScreen.Topmost = True
        ' The main window stays hidden until DownloadTemplatesDone fires, and then
        ' OnDownloadTemplateDone shows it again.
        Me.Hide()
        splashScreen.downloadTemplates()

    End Sub

    Private Sub splashScreen_DownloadTemplatesDone(sender As Object, e As EventArgs)
        ' BeginInvoke queues OnDownloadTemplateDone on the window's dispatcher, so it runs on the
        ' UI thread whichever thread raised the event.
        Me.Dispatcher.BeginInvoke(New CrossThreadUpdateWithThreadDelegate(AddressOf OnDownloadTemplateDone))
    End Sub

    Private Sub OnDownloadTemplateDone()
        Me.Show()
        ' The combo box is reloaded so that newly downloaded templates appear.
        LoadFilesComboBox(False)
    End Sub

    Private Sub mbExcel_MouseUp()

    End Sub

    ''' <summary>
    ''' Tries a silent activation first. On failure, the register prompt and dialog appear at most
    ''' once per Waitingtime minutes, counted from lastcheck.
    ''' </summary>
    Sub CheckLicenseandFeatures()
        Dim activation As New FormActivation(selectedlanguage, LocalSettings.helpURL, helpFlag, LocalSettings.helpbrowser)
        Dim timeNow As Date = Now()
        If (activation.tryToActivate(True) = True) Then
            readFeatures()
        Else
            Dim diff As Object = (timeNow - lastcheck).TotalMinutes
            ' Example: lastcheck at 10:00 with Waitingtime 30. A call at 10:20 gives 20 and shows
            ' nothing. A call at 10:31 gives 31, which is greater than 30, so it prompts and
            ' resets lastcheck. The comparison is strict, so exactly 30 does not prompt.
            If diff > Waitingtime Then
                lastcheck = Now()
                QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_PLZ_REGISTER, selectedlanguage, "Please register"), LogTypes.LogTypWarning)
                Dim Activa As New FormActivation(selectedlanguage, LocalSettings.helpURL, helpFlag, LocalSettings.helpbrowser)
                Activa.ShowDialog()
                If Activa.isactive = True Then
                    readFeatures()

                End If
            End If
        End If
    End Sub

    Private Sub TextBox_PreviewMouseRightButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' This only raises the rightclicked flag for other handlers to read. It is not reset here.
        rightclicked = True
    End Sub
End Class
