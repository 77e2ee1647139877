Imports System.Globalization
Imports System.Xml.Linq

''' <summary>
''' The settings store that the program and the licence library share. Values are kept in an XML
''' file in the user's folder; a setting never written there gives MySettings' default.
''' </summary>
Public Module LocalSettings

    ''' <summary>
    ''' Stays Nothing until InitializeSettings first runs. From then on it marks the store as set up
    ''' and names the file that Save rewrites. While it is Nothing, Save writes nothing, so values
    ''' set before initialization live only in memory.
    ''' </summary>
    Private settingsFile As String
    ''' <summary>
    ''' Holds every stored setting as invariant-culture text, shared by all properties of the
    ''' module. Keys compare without regard to case, so a file entry named lk and the property LK
    ''' reach the same value. A name missing here falls through to the application default.
    ''' </summary>
    Private ReadOnly values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Sets the store up once: a later call, such as the activation dialog's inside the program,
    ''' keeps the file chosen first. With createIfMissing the file is written when it is missing.
    ''' </summary>
    Public Sub InitializeSettings(ByVal path As String, ByVal createIfMissing As Boolean)
        ' A later call returns here before reading, so both its path and its file's values are
        ' ignored. ReadSettingsFile is the way to merge in another file.
        If settingsFile IsNot Nothing Then Return
        ' The path is fixed before the file is read. If loading throws, the store still counts as
        ' set up, and a second InitializeSettings call will not retry.
        settingsFile = path
        ReadSettingsFile(path, createIfMissing)
    End Sub

    ''' <summary>
    ''' Takes the values of a settings file in the store's format into the store.
    ''' </summary>
    Public Sub ReadSettingsFile(ByVal file As String, ByVal createIfMissing As Boolean)
        ' A missing file leaves the held values as they are. With createIfMissing, Write saves
        ' what is currently held, which on a fresh store is an empty settings element.
        If Not IO.File.Exists(file) Then
            If createIfMissing Then Write(file)
            Return
        End If
        ' Values are merged, not replaced. Each setting element overwrites the entry of the same
        ' name, with case ignored, and entries the file lacks stay. If one name appears twice, the
        ' later element wins. The root element's name is not checked, and malformed XML throws
        ' from XDocument.Load.
        For Each setting In XDocument.Load(file).Root.Elements("setting")
            values(setting.@name) = setting.Value
        Next
    End Sub

    ''' <summary>
    ''' Rewrites the whole file from memory. Nothing is written before InitializeSettings has chosen
    ''' a file.
    ''' </summary>
    Public Sub Save()
        If settingsFile IsNot Nothing Then Write(settingsFile)
    End Sub

    Private Sub Write(ByVal file As String)
        ' The folder is created first, so the first save into a user folder that does not yet
        ' exist succeeds. CreateDirectory does nothing when the folder already exists.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(file)))
        ' Each held entry becomes one setting element, with the key as its name attribute and the
        ' text as its content. Only names that were set or read from a file appear, so untouched
        ' settings keep following the application defaults.
        Dim doc As New XElement("settings", From v In values Select <setting name=<%= v.Key %>><%= v.Value %></setting>)
        doc.Save(file)
    End Sub

    ''' <summary>
    ''' Looks a name up in three steps. First the stored text, converted to T with the invariant
    ''' culture. Then the application default, if a setting of that name exists there. Otherwise
    ''' Nothing, which for T of Boolean, Integer or Date gives False, 0 or Date.MinValue.
    ''' </summary>
    Private Function GetValue(Of T)(ByVal name As String) As T
        Dim text As String = Nothing
        ' Stored text that does not convert throws instead of falling back to the default. Boolean
        ' accepts only True or False in any case, so a hand-edited value of 1 raises
        ' FormatException.
        If values.TryGetValue(name, text) Then Return CType(Convert.ChangeType(text, GetType(T), CultureInfo.InvariantCulture), T)
        ' Properties returns Nothing for a name the application settings do not define. This check
        ' keeps such names from reaching the indexer below.
        If MySettings.Default.Properties(name) Is Nothing Then Return Nothing
        Return CType(MySettings.Default(name), T)
    End Function

    ''' <summary>
    ''' Nothing removes the entry, so the getter falls back to the default again. Value-type
    ''' properties can never pass Nothing here, so setting False stores the text False and overrides
    ''' a default of True. Changes stay in memory until Save.
    ''' </summary>
    Private Sub SetValue(ByVal name As String, ByVal value As Object)
        If value Is Nothing Then
            values.Remove(name)
        Else
            ' The invariant culture keeps the text independent of the user's regional format, so
            ' GetValue parses it back the same way. A Date is kept only to whole seconds, so
            ' fractions of a second are lost on the round trip.
            values(name) = Convert.ToString(value, CultureInfo.InvariantCulture)
        End If
    End Sub

    Public Property LANGUAGE As String
        Get
            Return GetValue(Of String)("LANGUAGE")
        End Get
        Set(value As String)
            SetValue("LANGUAGE", value)
        End Set
    End Property

    Public Property helpURL As String
        Get
            Return GetValue(Of String)("helpURL")
        End Get
        Set(value As String)
            SetValue("helpURL", value)
        End Set
    End Property

    Public Property helpbrowser As String
        Get
            Return GetValue(Of String)("helpbrowser")
        End Get
        Set(value As String)
            SetValue("helpbrowser", value)
        End Set
    End Property

    Public Property downloadlink As String
        Get
            Return GetValue(Of String)("downloadlink")
        End Get
        Set(value As String)
            SetValue("downloadlink", value)
        End Set
    End Property

    Public Property updatelink As String
        Get
            Return GetValue(Of String)("updatelink")
        End Get
        Set(value As String)
            SetValue("updatelink", value)
        End Set
    End Property

    Public Property contentfilename As String
        Get
            Return GetValue(Of String)("contentfilename")
        End Get
        Set(value As String)
            SetValue("contentfilename", value)
        End Set
    End Property

    Public Property terms As String
        Get
            Return GetValue(Of String)("terms")
        End Get
        Set(value As String)
            SetValue("terms", value)
        End Set
    End Property

    Public Property termsandconditionslink As String
        Get
            Return GetValue(Of String)("termsandconditionslink")
        End Get
        Set(value As String)
            SetValue("termsandconditionslink", value)
        End Set
    End Property

    Public Property company As String
        Get
            Return GetValue(Of String)("company")
        End Get
        Set(value As String)
            SetValue("company", value)
        End Set
    End Property

    Public Property username As String
        Get
            Return GetValue(Of String)("username")
        End Get
        Set(value As String)
            SetValue("username", value)
        End Set
    End Property

    Public Property email As String
        Get
            Return GetValue(Of String)("email")
        End Get
        Set(value As String)
            SetValue("email", value)
        End Set
    End Property

    Public Property telephone As String
        Get
            Return GetValue(Of String)("telephone")
        End Get
        Set(value As String)
            SetValue("telephone", value)
        End Set
    End Property

    Public Property LK As String
        Get
            Return GetValue(Of String)("LK")
        End Get
        Set(value As String)
            SetValue("LK", value)
        End Set
    End Property

    Public Property connectionstr As String
        Get
            Return GetValue(Of String)("connectionstr")
        End Get
        Set(value As String)
            SetValue("connectionstr", value)
        End Set
    End Property

    Public Property companyLogo As String
        Get
            Return GetValue(Of String)("companyLogo")
        End Get
        Set(value As String)
            SetValue("companyLogo", value)
        End Set
    End Property

    Public Property updatetemplates As Boolean
        Get
            Return GetValue(Of Boolean)("updatetemplates")
        End Get
        Set(value As Boolean)
            SetValue("updatetemplates", value)
        End Set
    End Property

    Public Property colorstatus As Boolean
        Get
            Return GetValue(Of Boolean)("colorstatus")
        End Get
        Set(value As Boolean)
            SetValue("colorstatus", value)
        End Set
    End Property

    Public Property enableDB As Boolean
        Get
            Return GetValue(Of Boolean)("enableDB")
        End Get
        Set(value As Boolean)
            SetValue("enableDB", value)
        End Set
    End Property

    Public Property checkUpdate As Boolean
        Get
            Return GetValue(Of Boolean)("checkUpdate")
        End Get
        Set(value As Boolean)
            SetValue("checkUpdate", value)
        End Set
    End Property

    ''' <summary>
    ''' With neither a stored value nor a default, this reads Date.MinValue, which compares as
    ''' earlier than any other Date value.
    ''' </summary>
    Public Property nextUpdateCheck As Date
        Get
            Return GetValue(Of Date)("nextUpdateCheck")
        End Get
        Set(value As Date)
            SetValue("nextUpdateCheck", value)
        End Set
    End Property

    Public Property showTooltips As Boolean
        Get
            Return GetValue(Of Boolean)("showTooltips")
        End Get
        Set(value As Boolean)
            SetValue("showTooltips", value)
        End Set
    End Property

    Public Property doAutoSave As Boolean
        Get
            Return GetValue(Of Boolean)("doAutoSave")
        End Get
        Set(value As Boolean)
            SetValue("doAutoSave", value)
        End Set
    End Property

    ''' <summary>The licence service's address, from the application's configuration.</summary>
    Public ReadOnly Property velrifen_biz_telmedor_srv_WellaNorWebService As String
        Get
            ' Read-only and never kept in values, so the settings file cannot change it. Only the
            ' application configuration can.
            Return MySettings.Default.velrifen_biz_telmedor_srv_WellaNorWebService
        End Get
    End Property

    ' The licence entries; they have no default.
    Public Property Kunde As String
        Get
            ' Lizenz.Initialize compares this, without regard to case, against the customer field
            ' of the key.
            Return GetValue(Of String)("Kunde")
        End Get
        Set(value As String)
            SetValue("Kunde", value)
        End Set
    End Property

    Public Property Response As String
        Get
            ' Holds the signed key that Lizenz.Initialize checks. Setting it does not recheck the
            ' licence; Initialize must run again before Licensed and the features reflect the new
            ' key.
            Return GetValue(Of String)("Response")
        End Get
        Set(value As String)
            SetValue("Response", value)
        End Set
    End Property

    Public Property CompanyLicense As String
        Get
            ' When this is not empty, Lizenz ties the key to it instead of to the computer's PCID.
            Return GetValue(Of String)("CompanyLicense")
        End Get
        Set(value As String)
            SetValue("CompanyLicense", value)
        End Set
    End Property

    Public Property cidk As String
        Get
            Return GetValue(Of String)("cidk")
        End Get
        Set(value As String)
            SetValue("cidk", value)
        End Set
    End Property

    Public Property comment As String
        Get
            Return GetValue(Of String)("comment")
        End Get
        Set(value As String)
            SetValue("comment", value)
        End Set
    End Property

    Public Property resultCode As Integer
        Get
            ' With nothing stored and no default, this reads 0.
            Return GetValue(Of Integer)("resultCode")
        End Get
        Set(value As Integer)
            SetValue("resultCode", value)
        End Set
    End Property

    Public Property resultCodeSpecified As Boolean
        Get
            Return GetValue(Of Boolean)("resultCodeSpecified")
        End Get
        Set(value As Boolean)
            SetValue("resultCodeSpecified", value)
        End Set
    End Property

End Module
