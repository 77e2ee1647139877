Imports velrifen.ws

''' <summary>The licence library's jobs, through its forms as the program opens them.</summary>
Public Class LicenceLibraryTests

    Public Sub New()
        UseLibrarySettings()
    End Sub

    ''' <summary>
    ''' Builds a key in the payload.signature form: the Base64 of customer, this machine's PCID, the
    ''' kind and further fields, then 256 random bytes from a fixed seed, so the key is the same on
    ''' each run yet its signature cannot verify.
    ''' </summary>
    Private Shared Function Forged(ByVal kind As String) As String
        Dim payload = Text.Encoding.UTF8.GetBytes("ACME;" & Lizenz.PCID & ";" & kind & ";2099-12-31;15")
        Dim signature(255) As Byte
        Dim rnd As New Random(7)
        rnd.NextBytes(signature)
        Return Convert.ToBase64String(payload) & "." & Convert.ToBase64String(signature)
    End Function

    <Fact>
    Public Sub OnlineActivationIsRefusedByTheServiceAndKeepsTheStoredKey()
        LocalSettings.Response = "stored-key"
        ' Initializing without key or customer clears any licence left by an earlier test, since
        ' these tests share static state.
        Lizenz.Initialize(Nothing, Nothing)
        Dim form As New FormActivation(1, "", "", "")
        Dim result = True
        ' result starts True, so the False asserted below shows tryToActivate ran to its end
        ' inside the dialog counter.
        Dim boxes = DismissingDialogs(Sub() result = form.tryToActivate(False))
        Assert.False(result)
        ' Exactly one message box is shown and closed.
        Assert.Equal(1, boxes)
        Assert.Equal("stored-key", LocalSettings.Response)
        ' The stored key was evaluated again after the service's answer, and it is no licence.
        Assert.Equal("stored-key", Lizenz.LK)
        Assert.False(Lizenz.Licensed)
        Assert.False(form.isactive)
    End Sub

    <Fact>
    Public Sub ActivationFromSettingsWithoutAKeyIsNotActive()
        LocalSettings.Response = Nothing
        Dim form As New FormActivation(1, "", "", "")
        ' With True the key is taken from the settings, and with none stored nothing is activated.
        Assert.False(form.tryToActivate(True))
        Assert.False(Lizenz.KeyExist)
    End Sub

    <Fact>
    Public Sub ManualRegistrationOfAForgedKeyRestoresThePreviousKey()
        LocalSettings.Response = "previous-key"
        LocalSettings.Kunde = "ACME"
        Dim form As New FormManualRegistration
        form.txtLicenceKey.Text = Forged("F")
        ' The check handler is run by reflection, as a click would run it, with its message boxes
        ' closed.
        DismissingDialogs(Sub() Click(form, "btnCheck_Click"))
        Assert.Equal("previous-key", LocalSettings.Response)
        Assert.False(Lizenz.Licensed)
    End Sub

    <Fact>
    Public Sub LicenceKeyRequestChecksItsFields()
        Dim form As New FormRequestTestAccount("1", "", "", "", "Company", "Name", "+49 1", "a@b.c")
        form.txStreet.Text = "Street 1"
        Dim valid = False
        ' Valid fields pass without any message box.
        Assert.Equal(0, DismissingDialogs(Sub() valid = form.checkdaten()))
        Assert.True(valid)
        form.txEMail.Text = "?@?.?"
        Assert.Equal(1, DismissingDialogs(Sub() valid = form.checkdaten()))
        Assert.False(valid)
        form.txEMail.Text = ""
        ' An empty address together with this phone number also fails; the boxes shown are not
        ' counted here.
        form.txTelefon.Text = "+00 123"
        DismissingDialogs(Sub() valid = form.checkdaten())
        Assert.False(valid)
    End Sub

    <Theory>
    <InlineData(Nothing, False)>
    <InlineData("", False)>
    <InlineData("not a key", True)>
    <InlineData("bm90.c2ln", True)>
    Public Sub KeysThatDoNotVerifyLicenseNothing(ByVal key As String, ByVal exists As Boolean)
        ' Nothing and an empty string count as no key. Any other text counts as a key even when it
        ' cannot verify, such as two Base64 parts joined by a dot.
        Lizenz.Initialize(key, "ACME")
        AssertNothingLicensed()
        Assert.Equal(exists, Lizenz.KeyExist)
    End Sub

    <Theory>
    <InlineData("F")>
    <InlineData("T")>
    Public Sub ForgedKeysLicenseNothing(ByVal kind As String)
        Lizenz.Initialize(Forged(kind), "ACME")
        AssertNothingLicensed()
        Assert.True(Lizenz.KeyExist)
    End Sub

    Private Shared Sub AssertNothingLicensed()
        Assert.False(Lizenz.Licensed)
        Assert.False(Lizenz.TestLicense)
        Assert.Equal(Date.MinValue, Lizenz.ExpireDate)
        ' Every Features value is checked, so a feature added to the enum is covered too.
        For Each f As Lizenz.Features In [Enum].GetValues(GetType(Lizenz.Features))
            Assert.False(Lizenz.Feature(f))
        Next
    End Sub

    <Fact>
    Public Sub SettingsPersistInTheirFileAndAreReadFromAnother()
        LocalSettings.company = "Written Ltd"
        LocalSettings.enableDB = True
        LocalSettings.nextUpdateCheck = New Date(2030, 1, 2, 3, 4, 5)
        LocalSettings.Save()
        ' The file holds setting elements keyed by their name attribute, read here into a
        ' dictionary.
        Dim saved = XDocument.Load(SettingsFile).Root.Elements("setting").ToDictionary(Function(e) e.@name, Function(e) e.Value)
        Assert.Equal("Written Ltd", saved("company"))

        Dim other = IO.Path.GetTempFileName()
        IO.File.WriteAllText(other, "<settings><setting name=""company"">Read Ltd</setting><setting name=""Kunde"">K1</setting><setting name=""enableDB"">False</setting></settings>")
        ' Values absent from the other file keep what is already held, as nextUpdateCheck shows.
        LocalSettings.ReadSettingsFile(other, False)
        Assert.Equal("Read Ltd", LocalSettings.company)
        Assert.Equal("K1", LocalSettings.Kunde)
        Assert.False(LocalSettings.enableDB)
        Assert.Equal(New Date(2030, 1, 2, 3, 4, 5), LocalSettings.nextUpdateCheck)
        ' A setting never written gives its default.
        Assert.Equal("I", LocalSettings.helpbrowser)
    End Sub

    <Fact>
    Public Sub TranslationFallsBackToTheDefaultThenTheKey()
        ' Language 1 gives the English text, language 2 another text, and language 3 the given
        ' fallback; an unknown key comes back unchanged.
        Assert.Equal("Refresh", velrifen.ws.TranslateHelper.Translate(TranslationConstants.TXT_REFRESH, 1))
        Assert.NotEqual("Refresh", velrifen.ws.TranslateHelper.Translate(TranslationConstants.TXT_REFRESH, 2))
        Assert.Equal("fallback", velrifen.ws.TranslateHelper.Translate(TranslationConstants.TXT_REFRESH, 3, "fallback"))
        Assert.Equal("no such key", velrifen.ws.TranslateHelper.Translate("no such key", 1))
    End Sub

End Class
