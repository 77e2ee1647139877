Imports System.IO
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Net
Imports System.Web.Services
Imports System
Imports System.Security.AccessControl
Imports System.IO.Path
Imports Microsoft
Imports Microsoft.Win32

''' <summary>
''' Interaction logic for Application.xaml
''' </summary>
Partial Public Class Application

    ''' <summary>
    ''' Pairs a file from the program folder with its file version string, so it can be compared
    ''' with the entries of the downloaded dependency list.
    ''' </summary>
    Private Structure FileInformation
        Dim filename As String
        Dim version As String
    End Structure


    ''' <summary>
    ''' Startup order: load settings, require accepted terms (otherwise the process exits), run the
    ''' update check when due, parse the command line, register file associations, show the main
    ''' window and open any file given, then fetch templates if that setting is on.
    ''' </summary>
    Private Sub Application_Startup(sender As Object, e As System.Windows.StartupEventArgs)
        Dim args As String() = e.Args

        Dim strAppDataFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
        ' Gives a path such as LocalApplicationData\velrifen\qc_settings.xml, so each user keeps
        ' their own settings.
        Dim strSettingsPath As String = System.IO.Path.Combine(strAppDataFolder, "velrifen", "qc_settings.xml")

        LocalSettings.InitializeSettings(strSettingsPath, True) 'to set the settings file somewhere in the user directory

        Dim MWin = New MainWindow

        ' The dialog opens when terms were never answered or were declined; the check right after
        ' it relies on the dialog to store "accept" in LocalSettings.terms.
        If LocalSettings.terms = "" Or LocalSettings.terms = "decline" Then
            Dim twin = New Termsandconditions
            twin.ShowDialog()
            twin.Close()
            If LocalSettings.terms = "accept" Then
                ' On first acceptance, the database is switched to the Jet file qcbase.MDB in the
                ' program folder, and templates are downloaded at once.
                LocalSettings.enableDB = False
                Dim appdir = AppDomain.CurrentDomain.BaseDirectory
                LocalSettings.connectionstr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & appdir & "qcbase.MDB"
                UpdateTemplates()
                'This is a dirty trick. updatetemplates only needs to run once, but when a terms update comes, we need the templates for consent form.
                'so we enable this setting once to get it. After it's done (the next line) we set it to false (see UpdateTemplates below too)
                'This setting is stored in the registry and if this method only runs once, it stays there and always overwrites whatever user might have
                'imported. So after this first import this sub is disabled again.
                LocalSettings.updatetemplates = False
            End If
        End If

        ' update before connection
        If LocalSettings.terms <> "accept" Then Environment.Exit(0)

        ' Whole days since the scheduled check date; zero or more means the date has come.
        ' Example: a date 3 days ago gives 3, and one 2 days ahead gives -2, which skips the
        ' check.
        Dim diffdays = Now.Subtract(LocalSettings.nextUpdateCheck).Days

        If diffdays >= 0 And LocalSettings.checkUpdate Then
            'http://msdn.microsoft.com/en-us/library/t5tsewed%28v=vs.85%29.aspx

            Dim language As String = LocalSettings.LANGUAGE 'set here for usage by whole function

            Dim WebClient As New WebClient()

            Dim programdir = AppDomain.CurrentDomain.BaseDirectory
            Dim dependencylocation = Path.Combine(programdir, "dependencies.xml")
            ' Deleting the old list means a failed download cannot leave a stale file to be read.
            If File.Exists(dependencylocation) Then
                File.Delete(dependencylocation)
            End If
            Dim reader As StreamReader
            Dim serializer As XmlSerializer
            Dim dependencies As List(Of DependencyInfo) = New List(Of DependencyInfo)
            Try
                WebClient.DownloadFile(LocalSettings.updatelink & "dependencies.xml", dependencylocation)

                'read the file
                reader = New StreamReader(dependencylocation)
                ' This serializer is used again further down when the list is fetched a second
                ' time.
                serializer = New XmlSerializer(dependencies.GetType())
                Try
                    dependencies = serializer.Deserialize(reader)
                Finally
                    reader.Close()
                End Try
            Catch ex As Exception
                ' Without the list nothing needs updating, and the start goes on.
                MsgBox(TranslateHelper.Translate(TranslationConstants.UPDATE_FAILED, language, "Update failed."))
            End Try
            'the properly indexable generic list
            Dim allDependencies As List(Of DependencyInfo) = dependencies.ToArray.ToList

            'see here: http://visualbasic.about.com/od/codesnippets/a/versionofdlls.htm
            Dim filePaths() = Directory.GetFiles(programdir)
            Dim fileInformations As List(Of FileInformation) = New List(Of FileInformation)()
            Dim filevers As FileVersionInfo
            For I = 0 To filePaths.Length - 1 ' needed to be updated
                filevers = FileVersionInfo.GetVersionInfo(filePaths(I))
                Dim myinfo As FileInformation = New FileInformation()
                myinfo.filename = Path.GetFileName(filePaths(I))
                myinfo.version = filevers.FileVersion
                fileInformations.Add(myinfo)
            Next

            Dim hassomething As Boolean = False
            Dim needsupdate As Boolean = False
            ' Walks backwards because RemoveAt shifts the later items down, so indices not yet
            ' visited stay valid.
            For idx = dependencies.Count - 1 To 0 Step -1 'remove unnecessary dependencies as we go
                hassomething = False
                For jdx = 0 To fileInformations.Count - 1 ' see if exists and needs updating
                    If dependencies(idx).FileName.ToLower = fileInformations(jdx).filename.ToLower Then
                        Dim newVersion As Version = Nothing
                        Dim oldVersion As Version = Nothing
                        Dim isNewer As Boolean
                        If Version.TryParse(dependencies(idx).Version, newVersion) AndAlso Version.TryParse(fileInformations(jdx).version, oldVersion) Then
                            isNewer = newVersion > oldVersion
                        Else
                            isNewer = dependencies(idx).Version > fileInformations(jdx).version
                        End If
                        If isNewer Then
                            'remove it, i will never update
                            dependencies.RemoveAt(idx)
                            needsupdate = True
                            ' Leaves the inner loop, since after the removal dependencies(idx)
                            ' points to a different entry.
                            Exit For
                        Else
                            hassomething = True
                        End If
                    End If
                Next
            Next

            ' Can only be True when the list was read and at least one listed file is newer than
            ' the local copy.
            If needsupdate Then 'there is something to update and we don't just want to download the dependenciy file
                ' Only Yes goes on with the update; No and Cancel both carry on with startup.
                Dim updateanswer = MsgBox(TranslateHelper.Translate(TranslationConstants.UPDATE_AVAILABLE_LONGTEXT, language, "An update is available. Do you want to download it now?"), MsgBoxStyle.YesNoCancel, TranslateHelper.Translate(TranslationConstants.UPDATE_AVAILABLE, language, "Update available"))
                If updateanswer = MsgBoxResult.Yes Then
                    Try
                        'write registry key for starter
                        Dim strAppDirectory As String
                        strAppDirectory = System.IO.Path.GetDirectoryName(System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName)
                        ' Stores the folder of the running executable under the current user's key
                        ' so the starter program can find the installation.
                        Dim rkm As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\telmedor\velrifen\locationr", True)
                        If IsNothing(rkm) Then
                            rkm = Registry.CurrentUser.CreateSubKey("Software\telmedor\velrifen\locationr")
                        End If
                        rkm.SetValue("location", strAppDirectory)
                        rkm.Close()
                        rkm.Dispose()

                        Dim dirpath = strAppDirectory

                        ' The starter is copied to starter2.exe and the original is deleted before
                        ' starter2 is launched; End then stops this process at once.
                        If File.Exists(Path.Combine(dirpath, "starter.exe")) Then
                            File.Copy(Path.Combine(dirpath, "starter.exe"), Path.Combine(dirpath, "starter2.exe"), True)
                            File.Delete(Path.Combine(dirpath, "starter.exe"))
                            Process.Start(Path.Combine(dirpath, "starter2.exe"))
                            End
                        ElseIf File.Exists(Path.Combine(dirpath, "starter2.exe")) Then 'avoid loops in case something goes wrong
                            Process.Start(Path.Combine(dirpath, "starter2.exe"))
                            End
                        Else
                            Dim starterdl = MsgBox(TranslateHelper.Translate(TranslationConstants.STARTER_NOT_FOUND_DOWNLOAD, language, "Starter not found. Download now?"), MsgBoxStyle.YesNo, TranslateHelper.Translate(TranslationConstants.STARTER_NOT_FOUND, language, "Starter not found."))
                            If starterdl = MsgBoxResult.Yes Then 'grab the dependencies file but it will contain everything
                                ' The list is downloaded again into the program folder so the
                                ' qcstarter.exe entry can be looked up by file name.
                                WebClient.DownloadFile(LocalSettings.updatelink & "dependencies.xml", Path.Combine(dirpath, "dependencies.xml"))

                                'read the file
                                Dim updreader As StreamReader
                                Dim updserializer As XmlSerializer
                                Dim updatedependencies As List(Of DependencyInfo) = New List(Of DependencyInfo)
                                updreader = New StreamReader(Path.Combine(dirpath, "dependencies.xml"))
                                Try
                                    ' The serializer from the first read exists here, because
                                    ' needsupdate can only be True after that read succeeded.
                                    updatedependencies = serializer.Deserialize(updreader)
                                Finally
                                    updreader.Close()
                                End Try
                                For idx = 0 To updatedependencies.Count - 1
                                    If updatedependencies.Item(idx).FileName.ToLower = "qcstarter.exe" Then
                                        ' The starter is downloaded from updatelink plus the
                                        ' entry's AliasName, saved as starter2.exe and started,
                                        ' and then this process ends.
                                        WebClient.DownloadFile(LocalSettings.updatelink & updatedependencies.Item(idx).AliasName, Path.Combine(dirpath, "starter2.exe"))
                                        Process.Start(Path.Combine(dirpath, "starter2.exe"))
                                        End
                                    End If
                                Next
                                'just in case web url failed
                                Dim updateManual = MsgBox(TranslateHelper.Translate(TranslationConstants.ERROR_DOWNLOADING_STARTER, language, "Error downloading starter."), MsgBoxStyle.OkCancel, TranslateHelper.Translate(TranslationConstants.DOWNLOAD_ERROR, language, "Download error."))
                                If updateManual = MsgBoxResult.Ok Then
                                    ' Ok hands the starter URL to the system's default handler for
                                    ' a manual download.
                                    System.Diagnostics.Process.Start(LocalSettings.updatelink & "QCstarter.exe")
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(TranslateHelper.Translate(TranslationConstants.UPDATE_FAILED, language, "Update failed."))
                    End Try

                    ' If the connection string refers to qcbase.mdb in the program folder
                    ' (compared in lower case) and that file is missing, blank.mdb is copied there
                    ' so the database exists.
                    Dim updfile = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "qcbase.mdb")
                    Dim [cstr] = LocalSettings.connectionstr
                    If [cstr].ToLower.Contains(updfile.ToLower) Then
                        If Not File.Exists(updfile) Then
                            Dim blank = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "blank.mdb")
                            If File.Exists(blank) Then
                                File.Copy(blank, updfile)
                            End If
                        End If
                    End If
                End If
            End If
            ' Schedules the next check 14 days from now; every path that reaches this line sets
            ' it, whether the update ran or not.
            LocalSettings.nextUpdateCheck = Now.AddDays(14)
        End If

        Dim fileToOpen As String = Nothing
        Dim ext_str As String = Nothing
        ' The licence check stays on unless the first of two arguments is "-check".
        Dim check_license As Boolean = True
        If Not args Is Nothing Then
            ' A single argument is a file to open unless it is "-check". With two arguments,
            ' "-check" turns the licence check off, "-dbase" makes the second argument the
            ' connection string, and anything else opens the second argument as a file.
            If args.Length = 1 Then
                If Not args(0).ToLower = "-check" Then
                    fileToOpen = args(0)
                    ext_str = IO.Path.GetExtension(fileToOpen)
                ElseIf args(0).ToLower = "-check" Then
                    check_license = True
                End If
            ElseIf args.Length = 2 Then
                If args(0).ToLower = "-check" Then
                    check_license = False
                ElseIf args(0).ToLower = "-dbase" Then
                    ' This is set after the update step, so the blank.mdb copy above used the
                    ' stored connection string, not this one.
                    LocalSettings.connectionstr = args(1)
                Else
                    fileToOpen = args(1)
                    ext_str = IO.Path.GetExtension(fileToOpen)
                End If
            End If
        End If

        'File association
        register_extensions()

        ' GetExtension returns an empty string, not Nothing, for a path without an extension, so
        ' this holds whenever a file argument was given.
        If Not ext_str Is Nothing Then 'we're opening a file
            MWin.StartInEditMode = False
        End If
        MWin.Clicense = check_license
        MWin.Show()
        If Not fileToOpen Is Nothing Then
            MWin.OpenFile(fileToOpen)
        End If

        ' Does nothing unless the updatetemplates setting is on; it runs after the window is
        ' shown.
        UpdateTemplates()

    End Sub

    Private Sub UpdateTemplates()


        ' Gated by the stored setting, which the terms step above turns off after its one forced
        ' download.
        If LocalSettings.updatetemplates Then
            Dim splash As New SplashScreen()

            Dim qcpath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + "\Velrifen\"

            ' Makes sure the Documents\Velrifen folder exists before the splash screen downloads
            ' templates.
            If Not System.IO.Directory.Exists(qcpath) Then
                System.IO.Directory.CreateDirectory(qcpath)
            End If

            splash.downloadTemplates()

        End If
    End Sub

    ''' <summary>
    ''' Registers .qq and .qqa for the current user, both pointing at this assembly and the qqkl.ico
    ''' icon beside it; .qqa is registered only if .qq succeeded.
    ''' </summary>
    Private Sub register_extensions()
        'File association
        Dim app_path As String = GetType(Application).Assembly.Location
        Dim local_path As String = System.AppDomain.CurrentDomain.BaseDirectory
        Dim icon_path As String = local_path + "qqkl.ico"
        Dim assoc1 As Boolean = FileExtension.registerExtensionForCurrentUser(".qq", app_path, icon_path, "Velrifen Questionnaire")
        If assoc1 Then
            FileExtension.registerExtensionForCurrentUser(".qqa", app_path, icon_path, "Velrifen Answers")
        End If
    End Sub

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <System.Diagnostics.DebuggerHidden()>
        Get
            ' Each read builds a new AssemblyInfo for the executing assembly.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property


End Class
