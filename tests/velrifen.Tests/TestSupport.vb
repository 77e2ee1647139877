Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the tests share: the settings file set up as the library sets it up, and forms driven as a user would.</summary>
Friend Module TestSupport

    Private Const LicenceServicePort As Integer = 8732
    Private licenceService As Net.HttpListener

    Friend ReadOnly Property SettingsFile As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "velrifen", "qc_settings_ws.xml")
        End Get
    End Property

    ''' <summary>The settings store on the library's own file, and the licence service stand-in on this machine.</summary>
    Friend Sub UseLibrarySettings()
        LocalSettings.InitializeSettings(SettingsFile, True)
        If licenceService IsNot Nothing Then Return
        licenceService = Global.LicenceService.LicenceServiceStub.Start(LicenceServicePort)
        ' The runner's application domain gives the settings no configuration file, so the address
        ' that an application's configuration gives is set here.
        Dim settings = CType(Type.GetType("velrifen.MySettings, velrifenshared").GetProperty("Default").GetValue(Nothing), Configuration.SettingsBase)
        settings("velrifen_biz_telmedor_srv_WellaNorWebService") = "http://127.0.0.1:" & LicenceServicePort & "/WellaNorWebService"
    End Sub

    ''' <summary>Runs the call while every message box it opens is closed, and returns the boxes' count.</summary>
    Friend Function DismissingDialogs(ByVal action As Action) As Integer
        Dim count = 0
        Dim known As New HashSet(Of Form)(System.Windows.Forms.Application.OpenForms.Cast(Of Form))
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(x) Not known.Contains(x) AndAlso x.Modal).ToList
                                           count += 1
                                           f.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return count
    End Function

    ''' <summary>Raises a form's own event handler, as a click on its control does.</summary>
    Friend Sub Click(ByVal form As Object, ByVal handler As String)
        form.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {Nothing, EventArgs.Empty})
    End Sub

End Module
