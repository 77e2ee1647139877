' An about dialog that shows the version, license details and product name, with captions
' translated through TranslateHelper for the language index passed to the constructor. The
' constructor stores the language and product name, and the Loaded handler later reads them to
' fill the labels from ws.Lizenz. Several gestures bring up extra detail: clicks on the name,
' version or license labels open message boxes. F12 opens the admin menu on the main window and
' then closes this dialog. F1 or the info button builds a plain-text diagnostic report, which adds
' the parameter tables and recent log rows when the database is enabled.
Imports MahApps.Metro.Controls
Imports MahApps.Metro
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Interaction logic for AboutWindow.xaml
''' </summary>
Partial Public Class AboutWindow
    Inherits MetroWindow

    ''' <summary>
    ''' Language index that every TranslateHelper.Translate call here receives; Loaded and
    ''' report_settings read it after construction.
    ''' </summary>
    Private lang As Integer

    ''' <summary>
    ''' Product name, shown above the license company and at the head of the diagnostic report.
    ''' </summary>
    Private pname As String


    Public Sub New(lang As Integer, pname As String)

        Me.lang = lang
        Me.pname = pname

        InitializeComponent()

        ' The third argument is the English text passed along with the key, so the title reads
        ' "About" in the fallback case.
        Me.Title = TranslateHelper.Translate(TranslationConstants.ABOUT_WINDOW_TITLE, lang, "About")

    End Sub


    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click

        Me.Close()
    End Sub

    Private Sub txtApplicationURL_Click(sender As Object, e As RoutedEventArgs) Handles txtApplicationURL.Click

        ' The button's visible content is the launch target, so changing the label text changes
        ' what Process.Start opens.
        System.Diagnostics.Process.Start(txtApplicationURL.Content.ToString())
    End Sub


    Private Sub MetroWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Any translation of this key must keep the {0} placeholder, or String.Format drops the
        ' version; stray braces would make it throw a FormatException.
        Dim aboutText As String = TranslateHelper.Translate(TranslationConstants.ABOUT_VERSION, lang, "Version : {0}")

        txtApplicationVersion.Text = String.Format(aboutText, MainWindow.QCVersion())
        ' Date.MinValue marks a license without expiry, so the label is blanked instead of showing
        ' the minimum date; the formatted string is only used in the Else branch.
        Dim ed As String = ws.Lizenz.ExpireDate.ToShortDateString
        If ws.Lizenz.ExpireDate = Date.MinValue Then
            lbl_ED.Content = ""
        Else
            lbl_ED.Content = TranslateHelper.Translate(TranslationConstants.EXPIRES_ON, lang, "Valid until: ") & ed
        End If
        lbl_LK.Content = "LK: " & ws.Lizenz.LK
        lbl_PCID.Content = "PCID: " & ws.Lizenz.PCID
        ' Product name and license company appear on two lines of the same text block.
        lbl_productname.Text = pname & vbNewLine & ws.Lizenz.CompanyLicense

    End Sub


    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click

        Me.Close()
    End Sub


    Public Overrides Sub OnApplyTemplate()

        MyBase.OnApplyTemplate()
        ' The template part is looked up after the base call has applied the template; the white
        ' background is set only when the title bar is shown and the part exists.
        Dim titleBar As UIElement = Me.GetTemplateChild("PART_TitleBar")
        If (Me.ShowTitleBar And titleBar IsNot Nothing) Then
            titleBar.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If

    End Sub

    Private Sub txtApplicationName_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles txtApplicationName.MouseRightButtonDown

        MainWindow.QCMsgBox("Developed by telmedor.example", MainWindow.LogTypes.LogTypInformation)
    End Sub

    Private Sub txtApplicationVersion_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles txtApplicationVersion.MouseLeftButtonUp
        ' A Nothing result from ReadParameter is reported as "no DB mgmt" rather than as an empty
        ' version.
        Dim v As String = DBLayer.ReadParameter("DBVersion")
        Dim dbversion As String
        If IsNothing(v) Then dbversion = "no DB mgmt" Else dbversion = v
        ' The build time is the last-write time of the running assembly file, so copying or
        ' touching that file changes what is shown.
        Dim qctimestamp As String = System.IO.File.GetLastWriteTime(System.Reflection.Assembly.GetExecutingAssembly().Location).ToString

        MainWindow.QCMsgBox("Built: " & qctimestamp & "    DB version: " & dbversion, MainWindow.LogTypes.LogTypInformation)
    End Sub

    Private Sub KeyUpTrigger(sender As Object, e As KeyEventArgs) Handles Me.KeyUp

        If e.Key = Key.F12 Then

            ' The cast assumes the application's main window is a MainWindow; any other type
            ' throws InvalidCastException here.
            Dim m As MainWindow = CType(My.Application.MainWindow, MainWindow)
            m.ShowAdminMenu()
            m.Focus()
            Me.Close()
        ElseIf e.Key = Key.F1 Then

            report_settings()
        End If

    End Sub

    ''' <summary>
    ''' The LK and PCID labels share this handler, so a click on either shows both values together.
    ''' </summary>
    Private Sub mouseleft_PCID(sender As Object, e As MouseButtonEventArgs) Handles lbl_LK.MouseLeftButtonDown, lbl_PCID.MouseLeftButtonDown

        MainWindow.QCMsgBox("LK: " & ws.Lizenz.LK & vbNewLine & "PCID: " & ws.Lizenz.PCID, MainWindow.LogTypes.LogTypInformation)
    End Sub

    ''' <summary>
    ''' Builds the report as one string and shows it in a non-modal FormInternal; if anything fails,
    ''' the exception goes to QCMsgBox and no form opens.
    ''' </summary>
    Private Sub report_settings()

        Try
            Dim txt As String = ""
            txt &= "Velrifen " & MainWindow.QCVersion() & " - " & pname & "  " & Now & vbNewLine
            txt &= "CheckUpdate: " & LocalSettings.checkUpdate & vbNewLine
            txt &= "ConnectionStr: " & LocalSettings.connectionstr & vbNewLine
            txt &= "Enable DB: " & LocalSettings.enableDB & vbNewLine
            txt &= "Help Browser: " & LocalSettings.helpbrowser & vbNewLine
            txt &= "Help URL: " & LocalSettings.helpURL & vbNewLine
            txt &= "Language: " & LocalSettings.LANGUAGE & vbNewLine
            txt &= "TRX WS: " & LocalSettings.velrifen_biz_telmedor_srv_WellaNorWebService & vbNewLine
            txt &= "Next Update: " & LocalSettings.nextUpdateCheck & vbNewLine
            txt &= "Terms: " & LocalSettings.terms & vbNewLine
            txt &= "Tooltips: " & LocalSettings.showTooltips & vbNewLine
            txt &= "Update Templates: " & LocalSettings.updatetemplates & vbNewLine
            txt &= "Downloadlink: " & LocalSettings.downloadlink & vbNewLine

            txt &= "User: " & LocalSettings.username & " / " & Environment.UserName & vbNewLine
            txt &= "Computer: " & My.Computer.Name & vbNewLine
            txt &= "App path: " & AppDomain.CurrentDomain.BaseDirectory.ToString & vbNewLine & vbNewLine

            ' The database sections are appended only when the local settings enable the database.
            If LocalSettings.enableDB Then
                txt &= "tbl_parameter: " & vbNewLine
                Dim rs As ADODB.Recordset = DBLayer.execute_Query("SELECT * from tbl_parameter")
                Dim param, pval As String
                While Not rs.EOF
                    param = ""
                    ' Each column is checked for both Nothing and DBNull, so a parameter "X" whose
                    ' pvalue is DBNull prints as " X=".
                    If Not IsNothing(rs.Fields("parameter").Value) AndAlso Not IsDBNull(rs.Fields("parameter").Value) Then param = rs.Fields("parameter").Value
                    pval = ""
                    If Not IsNothing(rs.Fields("pvalue").Value) AndAlso Not IsDBNull(rs.Fields("pvalue").Value) Then pval = rs.Fields("pvalue").Value
                    txt &= " " & param & "=" & pval & vbNewLine
                    rs.MoveNext()
                End While


                txt &= vbNewLine & "stbl_qctypes_values: " & vbNewLine
                ' The query receives a bare name rather than a SELECT statement, and its rows must
                ' expose qc_type, isocode, parameter and pvalue; each row prints as
                ' "type/iso/parameter=value".
                rs = DBLayer.execute_Query("stbl_qctypes_values")
                Dim qcType, isoCode, parameter, qcValue As String
                While Not rs.EOF
                    qcType = ""
                    If Not IsNothing(rs.Fields("qc_type").Value) AndAlso Not IsDBNull(rs.Fields("qc_type").Value) Then qcType = rs.Fields("qc_type").Value
                    isoCode = ""
                    If Not IsNothing(rs.Fields("isocode").Value) AndAlso Not IsDBNull(rs.Fields("isocode").Value) Then isoCode = rs.Fields("isocode").Value
                    parameter = ""
                    If Not IsNothing(rs.Fields("parameter").Value) AndAlso Not IsDBNull(rs.Fields("parameter").Value) Then parameter = rs.Fields("parameter").Value
                    qcValue = ""
                    If Not IsNothing(rs.Fields("pvalue").Value) AndAlso Not IsDBNull(rs.Fields("pvalue").Value) Then qcValue = rs.Fields("pvalue").Value
                    txt &= " " & qcType & "/" & isoCode & "/" & parameter & "=" & qcValue & vbNewLine
                    rs.MoveNext()
                End While

                txt &= vbNewLine & "tbl_log: " & vbNewLine
                ' Rows come newest first by id, and the counter stops the loop after 500 of them.
                rs = DBLayer.execute_Query("select * from tbl_log order by id desc")
                Dim max As Integer = 0
                While Not rs.EOF And max < 500

                    max = max + 1

                    Dim logDate As String = ""
                    If Not IsNothing(rs.Fields("sdate").Value) AndAlso Not IsDBNull(rs.Fields("sdate").Value) Then logDate = rs.Fields("sdate").Value
                    Dim logText As String = ""
                    If Not IsNothing(rs.Fields("stext").Value) AndAlso Not IsDBNull(rs.Fields("stext").Value) Then logText = rs.Fields("stext").Value
                    Dim logType As String = ""
                    If Not IsNothing(rs.Fields("styp").Value) AndAlso Not IsDBNull(rs.Fields("styp").Value) Then logType = rs.Fields("styp").Value

                    Dim technical As String = ""
                    Dim objectName As String = ""
                    Dim objectType As String = ""
                    Dim user As String = ""
                    Dim station As String = ""
                    ' These columns are read inside a Try with an empty Catch and are checked only
                    ' for Nothing. If a column is missing or a DBNull fails to convert, the loop
                    ' keeps going and that field and any after it stay empty.
                    Try
                        If Not IsNothing(rs.Fields("stechnical").Value) Then technical = rs.Fields("stechnical").Value
                        If Not IsNothing(rs.Fields("oobject").Value) Then objectName = rs.Fields("oobject").Value
                        If Not IsNothing(rs.Fields("otype").Value) Then objectType = rs.Fields("otype").Value
                        If Not IsNothing(rs.Fields("qcuser").Value) Then user = rs.Fields("qcuser").Value
                        If Not IsNothing(rs.Fields("qcstation").Value) Then station = rs.Fields("qcstation").Value
                    Catch ex As Exception

                    End Try

                    ' Each log row prints as "date/type/text=technical |
                    ' objecttype/object/user/station".
                    txt &= " " & logDate & "/" & logType & "/" & logText & "=" & technical & " | " & objectType & "/" & objectName & "/" & user & "/" & station & vbNewLine

                    rs.MoveNext()
                End While
            End If


            Dim f As New FormInternal
            f.txtBox.Text = txt
            ' Show rather than ShowDialog, so the report stays open independently of this dialog.
            f.Show()

        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' The disclaimer target comes from LocalSettings, so the link can be changed without touching
    ''' this code.
    ''' </summary>
    Private Sub btnDisclaimer_Click(sender As Object, e As RoutedEventArgs) Handles btnDisclaimer.Click
        System.Diagnostics.Process.Start(LocalSettings.termsandconditionslink)
    End Sub

    Private Sub btnInfo_Click(sender As Object, e As RoutedEventArgs) Handles btnInfo.Click

        report_settings()
    End Sub
End Class
