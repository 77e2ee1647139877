''' <summary>
''' A Windows form that collects a customer's company, address and contact details and sends a
''' license key or test account request, either by opening the default mail client with a prefilled
''' mailto link or by calling a web service. On load it translates its captions and fills the
''' computer name, computer ID and company from `Lizenz` and `LocalSettings`. The placeholder texts
''' "?" and "?@?.?" are cleared when a field gets focus, and `checkdaten` rejects them before either
''' request path runs. Text changes in company, name, telephone and email are copied into public
''' fields. F1 and the help menu both open help through a new `FormActivation` built from the help
''' settings given to the constructor.
''' </summary>
Public Class FormRequestTestAccount

  ' Variablen

  Private helpUrl As String
  Private LK As String
  Private arrowdown As Boolean = True
  ''' <summary>
  ''' Parsed from the constructor string with CInt and passed on to `TranslateHelper` and
  ''' `FormActivation`. A non-numeric string makes CInt throw, so the form is not created.
  ''' </summary>
  Private selectedlanguage As Integer
  ''' <summary>
  ''' `comp`, `nam`, `tel` and `email` are kept equal to their text boxes by the TextChanged
  ''' handlers further down, so other code can read them after the dialog closes.
  ''' </summary>
  Public comp As String
  Public nam As String
  Public tel As String
  Public email As String
  ''' <summary>
  ''' `helpF` is overwritten with "#request" every time help is opened, so the flag passed to the
  ''' constructor is only used until the first help call.
  ''' </summary>
  Private helpF As String
  Private helpB As String

  Public Sub New(ByVal selectedLang As String, ByVal helpURL As String, ByVal helpFlag As String, ByVal helpbrowser As String)

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    ' KeyPreview lets the form's KeyUp handler see F1 even while a text box has focus.
    Me.KeyPreview = True

    selectedlanguage = CInt(selectedLang)
    Me.helpUrl = helpURL
    helpF = helpFlag
    helpB = helpbrowser

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

  End Sub

  Public Sub New(ByVal pSelectedLanguage As String, ByVal pHelpUrl As String, ByVal pHelpFlag As String, ByVal pHelpBrowser As String, ByVal pCompany As String, ByVal pName As String, ByVal pTelephone As String, ByVal pEmail As String)
    ' Setting the Text properties after the base constructor raises the TextChanged handlers, so
    ' `comp`, `nam`, `email` and `tel` are filled at once. The Load handler later replaces the
    ' company text with `LocalSettings.Kunde`.
    Me.New(pSelectedLanguage, pHelpUrl, pHelpFlag, pHelpBrowser)
    Me.txCompany.Text = pCompany
    Me.txName.Text = pName
    Me.txEMail.Text = pEmail
    Me.txTelefon.Text = pTelephone
  End Sub

  Private Sub TranslateForm()

    ' Each caption falls back to the English text given as the third argument. The window title
    ' below uses the overload without a language argument.
    lbl_PC_NAME.Text = TranslateHelper.Translate(TranslationConstants.PC_NAME, selectedlanguage, "PC name")
    lbl_COMPUTER_ID.Text = TranslateHelper.Translate(TranslationConstants.COMPUTER_ID, selectedlanguage, "Computer ID")
    lbl_COMPANY.Text = TranslateHelper.Translate(TranslationConstants.COMPANY, selectedlanguage, "Company")
    lbl_ADDRESS_STREET.Text = TranslateHelper.Translate(TranslationConstants.ADDRESS_STREET, selectedlanguage,
                                                        "Street and no.")
    lbl_POSTCODE_CITY.Text = TranslateHelper.Translate(TranslationConstants.POSTCODE_CITY, selectedlanguage,
                                                       "Post Code and City ")
    lbl_CONUTRY.Text = TranslateHelper.Translate(TranslationConstants.CONUTRY, selectedlanguage, "Country")
    lbl_NAME.Text = TranslateHelper.Translate(TranslationConstants.NAME, selectedlanguage, "Name")
    lbl_EMAIL.Text = TranslateHelper.Translate(TranslationConstants.EMAIL, selectedlanguage, "Email")
    lbl_TELEPHONE.Text = TranslateHelper.Translate(TranslationConstants.TELEPHONE, selectedlanguage, "Telephone")
    btn_ONLINE_lICENCE_KEY_REQUSET.Text = TranslateHelper.Translate(TranslationConstants.ONLINE_lICENCE_KEY_REQUSET,
                                                                    selectedlanguage, "Online license key request")
    lbl_OR.Text = TranslateHelper.Translate(TranslationConstants.OR_txt, selectedlanguage, "Or")
    btnEMAIL.Text = TranslateHelper.Translate(TranslationConstants.SEND_EMAIL_TO_REQUEST, selectedlanguage,
                                              "Email license key request")
    chkContactUs.Text = TranslateHelper.Translate(TranslationConstants.PLEASE_CONTACT_ME_BE_EMAIL_TELEPHONE,
                                                  selectedlanguage, "Please contact me be email or telephone")

    Me.Text = TranslateHelper.Translate(TranslationConstants.REQUESTTESTACCOUNT)
  End Sub


  Private Sub frmRequestLK_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' Captions are translated first. The following assignments then overwrite field contents, and
    ' the `txCompany` assignment also updates `comp` through its TextChanged handler.
    TranslateForm()

    ' read computer name to fill REs, same in on Form as fallback when no PCID is netered
    txComputername.Text = System.Environment.MachineName

    ' read computer name to fill REs
    Dim ComputerName As String = My.Computer.Name

    ' Load Data from the REs, as we do not want to covofr the installation Wizard
    txCOID.Text = Lizenz.PCID
    txCompany.Text = LocalSettings.Kunde
    LK = LocalSettings.Response

    If LK <> "" Then

    End If
  End Sub

  ' //////////////////  Test if data are valid  ////////////////////////
  Function checkdaten() As Boolean

    ' Every check runs, and `field` keeps only the last failure. With company "?" and email
    ' "?@?.?", the message says "Please enter Your Email". Only the exact placeholders are
    ' rejected, so empty fields pass. Postcode, city and country are not checked, and a telephone
    ' starting with "+00" fails under an ordinal comparison.
    Dim msg As Boolean = True
    Dim field As String = ""

    If txTelefon.Text.StartsWith("+00", StringComparison.Ordinal) Then
      msg = False
      field = "Your telephone"
    End If


    If txCompany.Text = "?" Then
      msg = False
      field = "Your Company"
    End If
    If txStreet.Text = "?" Then
      msg = False
      field = "Your Address"
    End If

    If txName.Text = "?" Then
      msg = False
      field = "Your Name"
    End If

    If txEMail.Text = "?@?.?" Then
      msg = False
      field = "Your Email"
    End If

    If msg = False Then
      MsgBox("Please enter " + field + ", thank you")

    End If
    Return msg
  End Function

  Private Sub btnEMAIL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEMAIL.Click
    ' Call Email client and perform online Request

    Dim email As String = "register@licensing.example"
    Dim emailaddress As String
    Dim requestStub As String
    ' Validation comes first, so an invalid form never opens the mail client.
    If checkdaten() = False Then
      ' User has not set the fields zero
      Return
    End If

    ' Add Info text for EMail
    If chkContactUs.Checked Then
      requestStub = "Please contact me for further information."
    Else
      requestStub = ""
    End If


    ' Each field value goes through Uri.EscapeDataString, so spaces, ampersands or question marks
    ' typed by the user cannot break the subject or body of the mailto query. %0A adds line breaks
    ' and %23 puts '#' around the computer ID.
    Try
      ' Open emailclient with request data

      emailaddress = ("mailto:" + email + "?Subject=Request Velrifen License Key for Computer ID %23%23" + Uri.EscapeDataString(txCOID.Text) + "%23%23&body=Please send us a Velrifen License Key for  %0A%0ACompany: " + Uri.EscapeDataString(txCompany.Text) + " %0A%0AAddress: " + Uri.EscapeDataString(txStreet.Text) + "  " + Uri.EscapeDataString(txPLZ.Text) + " " + Uri.EscapeDataString(txOrt.Text) + "    " + Uri.EscapeDataString(txLand.Text) + " %0A%0APC     : " + Uri.EscapeDataString(txComputername.Text) + "%0A%0AContact: " + Uri.EscapeDataString(txName.Text) + "%0A%0AEMail: " + Uri.EscapeDataString(txEMail.Text) + "%0A%0ATelephone: " + Uri.EscapeDataString(txTelefon.Text) + "%0A%0A" + requestStub)
      ' Process.Start on a mailto URI opens the system's default mail handler. If that fails, the
      ' catch block shows the address and computer ID so the user can send the request by hand.
      Process.Start(emailaddress)
    Catch ex As Exception
      ' Error calling EMail client
      MsgBox("Error calling Email. Please contact send the request by email to register@licensing.example with reference to the Computer ID " + txCOID.Text)
    End Try

  End Sub

  Private Sub btn_ONLINE_lICENCE_KEY_REQUSET_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btn_ONLINE_lICENCE_KEY_REQUSET.Click
    ' Call Web Service and perform online test account request
    Try
      ' Turning off Expect100Continue before the proxy is created makes the request body go out
      ' without waiting for an HTTP 100-Continue reply.
      System.Net.ServicePointManager.Expect100Continue = False
      Dim svcP = New biz.telmedor.srv.WellaNorWebService()
      Dim res As biz.telmedor.srv.SvcCustomerResult

      ' Validation runs inside the Try, so a failure here just returns. Any exception from
      ' building the proxy or calling the service ends in the generic error message, and the form
      ' stays open.
      If checkdaten() = False Then
        Return
      End If

      ' Requesting test account

      res = svcP.svcCustomer(txCompany.Text, txStreet.Text, txOrt.Text, txPLZ.Text, txLand.Text, txName.Text,
                             txEMail.Text, "", "", txTelefon.Text, "", "QUESC")
      ' save local settings
      LocalSettings.cidk = res.cidk
      ' The result is stored and saved before the result code is checked, so failed requests are
      ' persisted as well.
      LocalSettings.comment = res.comment
      LocalSettings.resultCode = res.resultCode
      LocalSettings.resultCodeSpecified = res.resultCodeSpecified
      LocalSettings.Save()

      ' A result code of 0 counts as success: the account ID is shown and the form closes. Any
      ' other code shows the service's comment and leaves the form open for another attempt.
      If res.resultCode <> 0 Then
        ' Could not create test account
        MsgBox("Request failed: " + res.comment)
      Else
        ' Test account successful created
        MsgBox(
          "Your Account " + res.cidk +
          " was requested. You will receive an Email soon with the Password.")
        Close()
      End If
    Catch ex As Exception
      ' Error calling Web Service
      MsgBox("Error: Please try again.")
    End Try

  End Sub

  '  Help

  Private Sub lbl_COMPUTER_ID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_COMPUTER_ID.Click

  End Sub

  Private Sub HelpToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    HelpToolStripMenuItem.Click
    ' Show help-file

    Dim helpform As FormActivation
    Dim mywebbrowser As New HelpBrowser()
    ' Sets the same "#request" anchor that the F1 handler uses, so menu and key open the same help
    ' page.
    helpF = "#request"
    helpform = New FormActivation(selectedlanguage, helpUrl, helpF, helpB)
    helpform.showHelp(helpF)
  End Sub

  Private Sub FormRequestTestAccount_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyUp

    ' KeyData includes modifier keys, so only a plain F1 matches; Shift+F1 or Ctrl+F1 do nothing.
    If e.KeyData = Keys.F1 Then

      helpF = "#request"
      Dim helpform As FormActivation = New FormActivation(selectedlanguage, helpUrl, helpF, helpB)
      helpform.showHelp(helpF)
    End If
  End Sub

  Private Sub txCompany_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txCompany.Click

  End Sub

  Private Sub txCompany_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txCompany.Enter

    ' Clears the "?" placeholder on focus so the user types into an empty box. The other Enter
    ' handlers below do the same for their fields.
    If txCompany.Text = "?" Then
      txCompany.Text = ""
    End If


  End Sub

  Private Sub txStreet_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txStreet.Enter

    If txStreet.Text = "?" Then
      txStreet.Text = ""
    End If
  End Sub

  Private Sub txPLZ_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txPLZ.TextChanged

  End Sub


  Private Sub txOrt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txOrt.TextChanged

  End Sub

  Private Sub txLand_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txLand.TextChanged

  End Sub

  Private Sub txName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txName.TextChanged

    ' Set to public variable for check in main form
    nam = txName.Text
  End Sub

  Private Sub txEMail_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txEMail.TextChanged
    ' Set to public variable for check in main form
    email = txEMail.Text
  End Sub

  Private Sub txPLZ_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txPLZ.Enter

    If txPLZ.Text = "?" Then
      txPLZ.Text = ""
    End If
  End Sub

  Private Sub txOrt_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txOrt.Enter
    If txOrt.Text = "?" Then
      txOrt.Text = ""
    End If
  End Sub

  Private Sub txLand_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txLand.Enter
    If txLand.Text = "?" Then
      txLand.Text = ""
    End If
  End Sub

  Private Sub txName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txName.Enter
    If txName.Text = "?" Then
      txName.Text = ""
    End If
  End Sub

  Private Sub txEMail_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txEMail.Enter
    ' The email field uses its own placeholder, which must match the value `checkdaten` rejects.
    If txEMail.Text = "?@?.?" Then
      txEMail.Text = ""
    End If
  End Sub

  Private Sub txCompany_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txCompany.TextChanged
    ' Set to public variable for check in main form
    comp = txCompany.Text
  End Sub

  ''' <summary>
  ''' No Enter handler clears the telephone field. Its only check is the "+00" prefix test in
  ''' `checkdaten`.
  ''' </summary>
  Private Sub txTelefon_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txTelefon.TextChanged
    ' Set to public variable for check in main form
    tel = txTelefon.Text
  End Sub


End Class
