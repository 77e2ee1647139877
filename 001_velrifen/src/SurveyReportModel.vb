' Builds an Excel summary report for one survey and opens it in a visible Excel window. The
' constructor copies the survey's fields, questionnaire and partner list from a SurveyModel, then
' calls BuildReport and then ExportExcel, in that order. BuildReport fills the partner status
' counters and one QuestionSummary per question, and loads SP, the partner list used for answer
' lookups. ExportExcel writes four worksheets from that state, and two of them load each partner's
' answers again by themselves. Each partner contributes only its first answer header, and errors
' are shown through QCMsgBox instead of being thrown to the caller.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Win32
Imports System.Windows.Markup
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports GalaSoft.MvvmLight
Imports velrifen.MainWindow
Imports Color = System.Drawing.Color
Imports ColorTranslator = System.Drawing.ColorTranslator
Imports Cursor = System.Windows.Forms.Cursor
Imports Cursors = System.Windows.Forms.Cursors


Public Class SurveyReportModel
    Inherits SurveyModel
    'properties
    Private _partners As New ObservableCollection(Of SurveyPartnersModel)
    ''' <summary>
    ''' One entry per question of _QM, in questionnaire order. Filled by BuildReport and read by
    ''' three sheet writers, so its order sets the row order of those sheets.
    ''' </summary>
    Private _Qsummary As New ObservableCollection(Of QuestionSummary)
    ''' <summary>
    ''' Shown on the status sheet and taken from the inherited Questionnair rather than from _QM.
    ''' </summary>
    Private _numberQuestions As Integer = 0
    ''' <summary>
    ''' Count of every partner in _partners, whatever its status. The overview sheet compares
    ''' per-question PASSED and FAILED counts against it.
    ''' </summary>
    Private _numberPartner As Integer = 0
    Private _RECEIVED As Integer = 0
    Private _CREATED As Integer = 0
    ''' <summary>
    ''' Counts partners whose status is PASSED or APPROVED. The status sheet shows it under the
    ''' label "Status PASSED".
    ''' </summary>
    Private _APPROVED As Integer = 0
    Private _SENT As Integer = 0
    Private _CLOSED As Integer = 0

    ''' <summary>
    ''' Receives the source survey's questionnaire in the constructor. Its questions, not the ones
    ''' in Questionnair, become the summary rows.
    ''' </summary>
    Private _QM As QuestionnaireModel = New QuestionnaireModel
    ''' <summary>
    ''' Partner list loaded in BuildReport and used for answer lookups by BuildReport and by both
    ''' partner sheets. It stays Nothing if BuildReport fails before loading it, and then the
    ''' partner sheets fail inside ExportExcel's handler.
    ''' </summary>
    Public Property SP As ObservableCollection(Of SurveyPartnersModel)
 
    ''' <summary>
    ''' Marks this constructor as the one the MvvmLight IoC container should use.
    ''' </summary>
    <Ioc.PreferredConstructor()>
    Sub New(ByVal SM As SurveyModel)

        ' The wait cursor covers the whole build and export. It is reset only at the end of this
        ' constructor.
        Cursor.Current = Cursors.WaitCursor
        ' The shared questionnaire may still be another survey's, from an earlier report.
        SurveyQL = Nothing
        ' The report works from this copy of the source survey's questionnaire.
        _QM.CloneFrom(SM.Questionnair)
        _SurveyId = SM._SurveyId
        _SurveyStatus = SM.SurveyStatus
        _SurveyText = SM.SurveyText
        _SurveyBeginDate = SM.SurveyBeginDate
        _SurveyEndDate = SM.SurveyEndDate
        _SurveyComment = SM.SurveyComment
        ' These partners drive the status counts and the partner columns. The answers themselves
        ' come later through SP.
        _partners = SM.GetPartners(False, "")

        ' BuildReport must run first, because ExportExcel only reads the counters, _Qsummary and
        ' SP that it fills.
        BuildReport()
        ExportExcel()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub BuildReport()

        ' A failure at any step stops the rest of the build but keeps what was counted so far, and
        ' the constructor still goes on to export.
        Try
            ' 2) Numbers of partners
            _numberPartner = _partners.Count
            ' 3) Numbers of received, approved Answer
            For Each Partner As SurveyPartnersModel In _partners
                ' Statuses are compared as exact strings. For partners CREATED, PASSED, APPROVED
                ' and FAILED, the result is _CREATED 1, _APPROVED 2 and _numberPartner 4, and
                ' FAILED lands in no counter.
                If Partner.slstatus = "RECEIVED" Then
                    _RECEIVED = _RECEIVED + 1
                ElseIf Partner.slstatus = "CREATED" Then
                    _CREATED = _CREATED + 1
                ElseIf Partner.slstatus = "PASSED" Then
                    _APPROVED = _APPROVED + 1
                ElseIf Partner.slstatus = "APPROVED" Then
                    _APPROVED = _APPROVED + 1
                ElseIf Partner.slstatus = "SENT" Then
                    _SENT = _SENT + 1
                ElseIf Partner.slstatus = "CLOSED" Then
                    _CLOSED = _CLOSED + 1
                End If
            Next
            _numberQuestions = Questionnair.Questions.Count
            ' 4) Build a summary of question - Main summary
            For Each Q As QuestionModel In _QM.Questions
                Dim AS1 As New QuestionSummary
                AS1.ID = Q.QuestionId
                AS1.QuestionText = Q.QuestionText
                AS1.BType = Q.BehaviourType
                AS1.Answers = Q.Answers
                _Qsummary.Add(AS1)
            Next
            ' 5) Calculate summary of answers
            SP = loadSPartner_sid(False, "")
            For Each AnswerPartner As SurveyPartnersModel In SP
                ' A partner's answer headers are looked up by the partner's QQGUID.
                Dim AH = AnswerHeader.loadAnswers(AnswerPartner.QQGUID)
                For Each Ah1 As AnswerHeader In AH
                    ' Loads the answered questionnaire for this header. If nothing is found, the
                    ' header adds nothing to the counts.
                    Dim LQ = QuestionnaireSaveDB.LoadQuestionnairAnswers(Ah1.AID)
                    If Not IsNothing(LQ) Then
                        ' examine status of each question
                        For Each AQ As QuestionModel In LQ.Questions
                            ' Each answered question adds one to the counter of the summary with
                            ' the same question ID.
                            updateQuestionSummary(AQ)
                        Next
                    End If
                    ' Leaves after the first header, so only a partner's first answer header is
                    ' counted. If that header has no stored answers, later headers are not tried.
                    Exit For
                Next

            Next
         

        Catch ex As Exception
            ' The error is reported to the user, not thrown, so the constructor goes on to export.
            QCMsgBox(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one answered question to the summary counts. It matches by question ID, so the order of
    ''' questions in the answer set does not matter here, unlike on the partner sheets.
    ''' </summary>
    Private Sub updateQuestionSummary(ByVal AQ As QuestionModel)

        For Each Qs As QuestionSummary In _Qsummary
            ' Linear search over _Qsummary. An answered question whose ID has no summary changes
            ' nothing.
            If Qs.ID = AQ.QuestionId Then
                ' Statuses other than the six listed find the summary but increment no counter.
                If AQ.StatusAnswer = "PASSED" Then
                    Qs.PASSED += 1
                ElseIf AQ.StatusAnswer = "FAILED" Then
                    Qs.FAILED += 1
                ElseIf AQ.StatusAnswer = "OPEN" Then
                    Qs.OPEN += 1
                ElseIf AQ.StatusAnswer = "NR" Then
                    Qs.NR += 1
                ElseIf AQ.StatusAnswer = "PENDING" Then
                    Qs.PENDING += 1
                ElseIf AQ.StatusAnswer = "REQUEST" Then
                    Qs.REQUEST += 1
                End If
                ' Stops at the first summary with this ID, so with duplicate IDs only the first is
                ' counted.
                Exit For
            End If
        Next


    End Sub

    ''' <summary>
    ''' Starts a new Excel instance and fills a new workbook. Nothing here saves or closes it; the
    ''' workbook is left open in the visible Excel window for the user.
    ''' </summary>
    Private Sub ExportExcel()
        Dim xlBk As Excel.Workbook = Nothing
        Try
            ' Passed to Workbooks.Add for the optional template argument, so the workbook is built
            ' from Excel's default template.
            Dim missing = System.Reflection.Missing.Value

            Dim xlApp As Excel.Application = New Excel.Application
            xlApp.Visible = True

            xlBk = xlApp.Workbooks.Add(missing)


            ' Set summary information.   
            Dim bp As Object
            ' Built-in document properties are set by name: the title gets the survey text, the
            ' subject gets the current date and time, and the comments get QCVersion().
            bp = xlBk.BuiltinDocumentProperties
            bp("Title").Value = _SurveyText
            bp("Subject").Value = "Velrifen Summary Report " & Now
            bp("Comments").Value = "Generated by Velrifen, Version " & QCVersion()

            ' We add 3 more sheets to Workbook
            xlBk.Sheets.Add()
            xlBk.Sheets.Add()
            xlBk.Sheets.Add()


            ' Each writer names and fills its sheet through a worksheet reference. The Select
            ' calls only change which sheet is shown, and selecting sheet 1 last leaves the status
            ' sheet in front.
            SheetStatusAnswers(xlBk)
            xlBk.Sheets(2).Select()

            SheetOverview(xlBk)
            xlBk.Sheets(3).Select()

            SheetPartnersSummary(xlBk)
            xlBk.Sheets(4).Select()

            SheetPartnersAnswers(xlBk)
            xlBk.Sheets(1).Select()

        Catch ex As Exception
            ' A COM failure here stops the remaining sheets, but the sheets already written stay
            ' open in Excel.
            QCMsgBox(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a save dialog that opens in a Velrifen folder under My Documents and returns only the
    ''' file name part of the chosen path, or Nothing when the dialog is cancelled.
    ''' </summary>
    Private Function GetFileName() As String
        'Open Dialog for Input 
        Dim dialog As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog()
        ' The suggested file name is the survey text, and the filter offers only .xlsx.
        dialog.FileName = _SurveyText
        dialog.Filter = "Excel file|*.xlsx"
        Dim fileN As String
        ' The Velrifen folder under My Documents is created if it is missing, so the dialog can
        ' open there.
        Dim initDir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\Velrifen\"
        If Not (System.IO.Directory.Exists(initDir)) Then
            System.IO.Directory.CreateDirectory(initDir)
        End If
        dialog.InitialDirectory = initDir

        ' ShowDialog returns a nullable Boolean, so both False and Nothing take the Else branch.
        If dialog.ShowDialog() = True Then
            fileN = dialog.FileName
            ' Keeps the text after the last backslash. For "D:\Reports\Survey.xlsx" the backslash
            ' is at index 10, so Substring(11, 22 - 10 - 1) gives "Survey.xlsx". A path with no
            ' backslash is returned whole, since LastIndexOf gives -1.
            fileN = fileN.Substring(fileN.LastIndexOf("\") + 1, fileN.Length - fileN.LastIndexOf("\") - 1)
        Else
            fileN = Nothing
        End If

        Return fileN

    End Function

    ''' <summary>
    ''' Writes sheet 1: the survey title, partner and question counts, the partner status counts,
    ''' and a footer.
    ''' </summary>
    Private Sub SheetStatusAnswers(w As Excel.Workbook)
        Dim Cont As Integer

        'Worksheet name
        Dim WS As Excel.Worksheet = w.Sheets(1)
        ' WS is bound to sheet 1 by index, so the sheet is renamed whatever its name was after the
        ' sheets were added.
        WS.Name = "Status of Survey"

        Dim QM As QuestionModel = New QuestionModel
        WS.Cells(1, 1) = "Survey:"
        ' B1 holds the survey title in large blue bold type.
        WS.Cells(1, 2) = _SurveyText
        'Format, Font, Color
        With WS.Range("B1", "B1")
            .Font.Bold = True
            .Font.Size = 20
            ' ColorTranslator.ToOle turns a .NET color into the OLE color value that Excel's color
            ' properties take.
            .Font.Color = ColorTranslator.ToOle(Color.Blue)
        End With

        WS.Cells(2, 1) = "Description"
        WS.Columns(1).columnwidth = 30
        WS.Cells(2, 2) = "Quantity"
        'Format, Font, Color
        With WS.Range("A2", "B2")
            .Font.Bold = False
            .Font.Color = ColorTranslator.ToOle(Color.White)
            .Interior.Color = ColorTranslator.ToOle(Color.LightBlue)
        End With

        ' Rows 3 and 4 hold the partner count from _partners and the question count from
        ' Questionnair.
        WS.Cells(3, 1) = "Number of Partners"
        WS.Cells(3, 2) = _numberPartner
        WS.Cells(4, 1) = "Number of Questions"
        WS.Cells(4, 2) = _numberQuestions

        ' Give List of Partners

        Cont = 6
        ' Row 6 is the header of the status table, so row 5 stays empty as a spacer.
        WS.Cells(Cont, 1) = "Status"
        WS.Columns(1).columnwidth = 30
        WS.Cells(Cont, 2) = "Quantity"

        'Format, Font, Color
        With WS.Range("A" & Cont, "B" & Cont)
            .Font.Bold = True
            .Font.Color = ColorTranslator.ToOle(Color.White)
            .Interior.Color = ColorTranslator.ToOle(Color.LightBlue)

        End With

        ' Rows 7 to 11 list CREATED, RECEIVED, PASSED, SENT and CLOSED. Partners with any other
        ' status appear in no row, so the rows can add up to less than the partner count.
        WS.Cells(Cont + 1, 1) = "Status CREATED"
        WS.Cells(Cont + 1, 2) = _CREATED

        WS.Cells(Cont + 2, 1) = "Status RECEIVED"
        WS.Cells(Cont + 2, 2) = _RECEIVED

        WS.Cells(Cont + 3, 1) = "Status PASSED"
        ' This value is _APPROVED, which counts both PASSED and APPROVED partners.
        WS.Cells(Cont + 3, 2) = _APPROVED

        WS.Cells(Cont + 4, 1) = "Status SENT"
        WS.Cells(Cont + 4, 2) = _SENT

        WS.Cells(Cont + 5, 1) = "Status CLOSED"
        WS.Cells(Cont + 5, 2) = _CLOSED


        ' The footer starts at row 16, leaving a gap under the last status row at 11.
        Cont = Cont + 10
        WS.Cells(Cont, 1) = "Generated by Velrifen "
        WS.Cells(Cont + 1, 1) = "www.survey-reports.example 2015"

        ' Both footer rows are set in small red italics.
        With WS.Range("A" & Cont, "A" & Cont + 1)
            .Font.Italic = True
            .Font.Size = 8
            .Font.Color = ColorTranslator.ToOle(Color.Red)

        End With

    End Sub

    ''' <summary>
    ''' Writes sheet 2: one row per question with its type and the number of answers in each status,
    ''' shaded by how many partners share it.
    ''' </summary>
    Private Sub SheetOverview(w As Excel.Workbook)
        Dim Cont As Integer
        ' NumF is the base column width. It gives width 5 for the number and count columns, 40 for
        ' the question text and 20 for the type.
        Dim NumF As Integer = 5

        'Worksheet name
        Dim WS As Excel.Worksheet = w.Sheets(2)
        WS.Name = "Summary by Questions"
        Dim QM As QuestionModel = New QuestionModel

        WS.Cells(1, 1) = "Number"
        WS.Columns(1).columnwidth = NumF
        WS.Cells(1, 2) = "Question text"
        WS.Columns(2).columnwidth = NumF * 8
        WS.Cells(1, 3) = "Type"
        WS.Columns(3).columnwidth = NumF * 4
        WS.Cells(1, 4) = "Status PASSED"
        WS.Columns(4).columnwidth = NumF
        WS.Cells(1, 5) = "Status FAILED"
        WS.Columns(5).columnwidth = NumF
        WS.Cells(1, 6) = "Status OPEN"
        WS.Columns(6).columnwidth = NumF
        WS.Cells(1, 7) = "Status NR"
        WS.Columns(7).columnwidth = NumF
        WS.Cells(1, 8) = "Status PENDING"
        WS.Columns(8).columnwidth = NumF
        WS.Cells(1, 9) = "Status REQUEST"
        WS.Columns(9).columnwidth = NumF

        'Format, Font, Color
        With WS.Range("A1", "I1")
            ' A1 to I1 use the same white-on-light-blue header style as the other sheets.
            .Font.Bold = True
            .Font.Color = ColorTranslator.ToOle(Color.White)
            .Interior.Color = ColorTranslator.ToOle(Color.LightBlue)

        End With

        With WS.Range("D1", "I1")
            ' The six status headers are rotated to vertical so their long labels fit over the
            ' narrow count columns.
            .Orientation = 90
        End With


        ' Main Table loop

        Cont = 2
        ' Rows start at 2 and follow _Qsummary order, one row per question.
        For Each Qs As QuestionSummary In _Qsummary
            ' The leading apostrophe makes Excel store the ID as text, so an ID such as "1.10" is
            ' not turned into the number 1.1.
            WS.Cells(Cont, 1) = "'" & Qs.ID
            WS.Cells(Cont, 2) = Qs.QuestionText

            ' A type not listed leaves the Type cell empty.
            Select Case Qs.BType
                Case QuestionType.FlatText
                    WS.Cells(Cont, 3) = "Text"
                Case QuestionType.FlatTextNumeric
                    WS.Cells(Cont, 3) = "Numeric"
                Case QuestionType.YesNo
                    WS.Cells(Cont, 3) = "Yes/No"
                Case QuestionType.SingleChoice
                    WS.Cells(Cont, 3) = "Single Choice"
                Case QuestionType.DateField
                    WS.Cells(Cont, 3) = "Date Field"
                Case QuestionType.MultiChoice
                    WS.Cells(Cont, 3) = "Multi Choice"
                Case QuestionType.Chapter
                    WS.Cells(Cont, 3) = "Chapter"
                    ' Chapter, Enumeration and Info Text rows are shaded light gray across the
                    ' whole row.
                    WS.Rows(Cont).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
                Case QuestionType.Enumeration
                    WS.Rows(Cont).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
                    WS.Cells(Cont, 3) = "Enumeration"
                Case QuestionType.InfoText
                    WS.Cells(Cont, 3) = "Info Text"
                    WS.Rows(Cont).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
            End Select

            WS.Cells(Cont, 4) = Qs.PASSED
            ' With 4 partners, a PASSED count of 4 gives green, 2 gives light green, and 0 leaves
            ' the cell unfilled. FAILED below follows the same rule with red and light salmon.
            If Qs.PASSED = _numberPartner Then
                WS.Cells(Cont, 4).Interior.Color = ColorTranslator.ToOle(Color.Green)
            ElseIf Qs.PASSED > 0 Then
                WS.Cells(Cont, 4).Interior.Color = ColorTranslator.ToOle(Color.LightGreen)
            End If

            WS.Cells(Cont, 5) = Qs.FAILED
            If Qs.FAILED = _numberPartner Then
                WS.Cells(Cont, 5).Interior.Color = ColorTranslator.ToOle(Color.Red)
            ElseIf Qs.FAILED > 0 Then
                WS.Cells(Cont, 5).Interior.Color = ColorTranslator.ToOle(Color.LightSalmon)
            End If

            WS.Cells(Cont, 6) = Qs.OPEN
            If Qs.OPEN > 0 Then
                WS.Cells(Cont, 6).Interior.Color = ColorTranslator.ToOle(Color.LightYellow)
            End If
            ' The NR count is written without any fill.
            WS.Cells(Cont, 7) = Qs.NR

            WS.Cells(Cont, 8) = Qs.PENDING
            ' Any PENDING or REQUEST answer, like any OPEN one, shades its cell light yellow.
            If Qs.PENDING > 0 Then
                WS.Cells(Cont, 8).Interior.Color = ColorTranslator.ToOle(Color.LightYellow)
            End If

            WS.Cells(Cont, 9) = Qs.REQUEST
            If Qs.REQUEST > 0 Then
                WS.Cells(Cont, 9).Interior.Color = ColorTranslator.ToOle(Color.LightYellow)
            End If

            Cont = Cont + 1
        Next

    End Sub

    ''' <summary>
    ''' Writes sheet 3: question rows on the left, one column per partner from column 4 with that
    ''' partner's answer status for each question, then an answer-count row and a status row under
    ''' the table.
    ''' </summary>
    Private Sub SheetPartnersSummary(w As Excel.Workbook)
        Dim CPartner As Integer

        Dim NumF As Integer = 6
        Dim Cont As Integer

        'Worksheet name
        Dim WS As Excel.Worksheet = w.Sheets(3)
        WS.Name = "Summary by Partners"

        WS.Cells(1, 1) = "Number"
        WS.Columns(1).columnwidth = NumF
        WS.Cells(1, 2) = "Question text"
        WS.Columns(2).columnwidth = 40
        WS.Columns(2).WrapText = True
        WS.Cells(1, 3) = "Type"
        ' The partner headers, the answer-count row and the status row are added after the
        ' question rows.
        WS.Columns(3).columnwidth = 20

        ' Main Table loop

        Cont = 2
        ' Question rows start at row 2, in the same order and with the same type labels and
        ' shading as the overview sheet.
        For Each Qs As QuestionSummary In _Qsummary
            WS.Cells(Cont, 1) = "'" & Qs.ID
            WS.Cells(Cont, 2) = Qs.QuestionText

            Select Case Qs.BType
                Case QuestionType.FlatText
                    WS.Cells(Cont, 3) = "Text"
                Case QuestionType.FlatTextNumeric
                    WS.Cells(Cont, 3) = "Numeric"
                Case QuestionType.YesNo
                    WS.Cells(Cont, 3) = "Yes/No"
                Case QuestionType.SingleChoice
                    WS.Cells(Cont, 3) = "Single Choice"
                Case QuestionType.DateField
                    WS.Cells(Cont, 3) = "Date Field"
                Case QuestionType.MultiChoice
                    WS.Cells(Cont, 3) = "Multi Choice"
                Case QuestionType.Chapter
                    WS.Cells(Cont, 3) = "Chapter"
                    WS.Rows(Cont).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
                Case QuestionType.Enumeration
                    WS.Rows(Cont).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
                    WS.Cells(Cont, 3) = "Enumeration"
                Case QuestionType.InfoText
                    WS.Cells(Cont, 3) = "Info Text"
                    WS.Rows(Cont).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
            End Select
            Cont = Cont + 1
        Next

        ' Give Answers:
        ' Answer received
        Cont = Cont + 1
        ' With 10 questions filling rows 2 to 11, Cont is 12 after the loop, so the answer-count
        ' row is 13 and the status row is 15, with blank rows 12 and 14 between them.
        CPartner = Cont
        WS.Cells(CPartner, 1) = "Answer file received"
        Cont = Cont + 2
        ' Status
        Dim CSPartner As Integer = Cont
        WS.Cells(CSPartner, 1) = "Status"

        ' Give Details about Partners:
        Dim ColP = 3
        ' Partner columns start at 4, in _partners order.
        For Each Partner As SurveyPartnersModel In _partners
            ColP = ColP + 1
            ' The header shows the company and the partner name on two lines, rotated to fit the
            ' narrow column.
            WS.Cells(1, ColP) = Partner.PartnerCompany & vbCrLf & Partner.PartnerName
            WS.Columns(ColP).columnwidth = NumF

            WS.Cells(1, ColP).Orientation = 90

            ' The partner's overall status is shown as a short code with a color: OK, F, R or CR.
            ' Any other status, such as SENT, is written as its raw text without a fill.
            If Partner.slstatus = "PASSED" Then
                WS.Cells(CSPartner, ColP) = "OK"
                WS.Cells(CSPartner, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightGreen)
            ElseIf Partner.slstatus = "FAILED" Then
                WS.Cells(CSPartner, ColP) = "F"
                WS.Cells(CSPartner, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightSalmon)
            ElseIf Partner.slstatus = "RECEIVED" Then
                WS.Cells(CSPartner, ColP) = "R"
                WS.Cells(CSPartner, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightYellow)
            ElseIf Partner.slstatus = "CREATED" Then
                WS.Cells(CSPartner, ColP) = "CR"
                WS.Cells(CSPartner, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightPink)
            Else
                WS.Cells(CSPartner, ColP) = Partner.slstatus
            End If


            ' Scan Answers received for partners
            For Each AnswerPartner As SurveyPartnersModel In SP
                'scn difference between Answerheader and partnerheader
                If AnswerPartner.PartnerId = Partner.PartnerId Then

                    ' Only the first SP entry with this PartnerId is used. A partner with no match
                    ' gets only its header and status.
                    Dim AH = AnswerHeader.loadAnswers(AnswerPartner.QQGUID)
                    Dim NB As Integer = AH.Count
                    ' The answer-count row shows how many answer headers the partner has, even
                    ' though only the first is read below.
                    WS.Cells(CPartner, ColP) = NB

                    For Each Ah1 As AnswerHeader In AH
                        Dim LQ = QuestionnaireSaveDB.LoadQuestionnairAnswers(Ah1.AID)
                        If Not IsNothing(LQ) Then
                            ' Answer cells start at row 2 and move down one row per answered
                            ' question. They line up with the question rows only if the answer set
                            ' holds the same questions in the same order as _QM.
                            Dim ContA = 2
                            ' examine status of each question
                            For Each AQ As QuestionModel In LQ.Questions
                                If AQ.StatusAnswer = "PASSED" Then
                                    WS.Cells(ContA, ColP) = "OK"
                                    WS.Cells(ContA, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightGreen)
                                ElseIf AQ.StatusAnswer = "FAILED" Then
                                    WS.Cells(ContA, ColP) = "F"
                                    WS.Cells(ContA, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightSalmon)
                                ElseIf AQ.StatusAnswer = "OPEN" Then
                                    WS.Cells(ContA, ColP) = "OP"
                                    WS.Cells(ContA, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightYellow)
                                ElseIf AQ.StatusAnswer = "NR" Then
                                    WS.Cells(ContA, ColP) = "NR"
                                    WS.Cells(ContA, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
                                ElseIf AQ.StatusAnswer = "PENDING" Then
                                    WS.Cells(ContA, ColP) = "PE"
                                    WS.Cells(ContA, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightSkyBlue)
                                ElseIf AQ.StatusAnswer = "REQUEST" Then
                                    WS.Cells(ContA, ColP) = "RQ"
                                    WS.Cells(ContA, ColP).Interior.Color = ColorTranslator.ToOle(Color.LightPink)
                                End If
                                ' The row advances even for a status not listed, which leaves that
                                ' cell blank.
                                ContA = ContA + 1
                            Next

                        End If

                        ' Leaves after the first header, as BuildReport does.
                        Exit For
                    Next

                    Exit For
                End If

            Next


        Next

        'Format of one cell
        Dim maxC = WS.Cells(1, 1)
        ' The header style runs from A1 to the last partner column, or to C1 when there are no
        ' partners.
        Dim minC = WS.Cells(1, ColP)
        With WS.Range(maxC, minC)
            .Font.Bold = True
            .Font.Color = ColorTranslator.ToOle(Color.White)
            .Interior.Color = ColorTranslator.ToOle(Color.LightBlue)
        End With


    End Sub

    ''' <summary>
    ''' Writes sheet 4: each question followed by its answer options, with each partner's actual
    ''' answer marked in that partner's column from column 5 on.
    ''' </summary>
    Private Sub SheetPartnersAnswers(w As Excel.Workbook)

        Dim CPartner As Integer

        Dim NumF As Integer = 6
        Dim Cont As Integer

        'Worksheet name
        Dim WS As Excel.Worksheet = w.Sheets(4)
        WS.Name = "Overview Partners & Answers"

        WS.Cells(1, 1) = "Number"
        WS.Columns(1).columnwidth = NumF
        WS.Cells(1, 2) = "Question text"
        WS.Columns(2).columnwidth = 40
        WS.Columns(2).WrapText = True
        WS.Cells(1, 3) = "Type"
        WS.Columns(3).columnwidth = 20
        ' Column 4 lists the answer options, one row per option, so a question can take several
        ' rows here.
        WS.Cells(1, 4) = "Answer Options"
        WS.Columns(4).columnwidth = 40
        WS.Columns(4).WrapText = True

        ' Main Table loop

        Cont = 2
        ' Rows per question vary: Yes/No takes two, a single- or multi-choice question takes one
        ' per option, and the other listed types take one.
        For Each Qs As QuestionSummary In _Qsummary
            WS.Cells(Cont, 1) = "'" & Qs.ID
            WS.Cells(Cont, 2) = Qs.QuestionText

            Select Case Qs.BType
                Case QuestionType.FlatText
                    WS.Cells(Cont, 3) = "Text"
                    Cont = Cont + 1
                Case QuestionType.FlatTextNumeric
                    WS.Cells(Cont, 3) = "Numeric"
                    Cont = Cont + 1
                Case QuestionType.YesNo
                    WS.Cells(Cont, 3) = "Yes/No"
                    ' Yes and No go on consecutive rows, and the partner loop below marks one of
                    ' the two.
                    WS.Cells(Cont, 4) = "Yes"
                    WS.Cells(Cont + 1, 4) = "No"
                    Cont = Cont + 2
                Case QuestionType.SingleChoice
                    WS.Cells(Cont, 3) = "Single Choice"
                    ' One row per option of the questionnaire copy, in its stored order.
                    For Each AO As AnswerModel In Qs.Answers
                        WS.Cells(Cont, 4) = AO.AnswerText
                        Cont = Cont + 1
                    Next
                Case QuestionType.DateField
                    WS.Cells(Cont, 3) = "Date Field"
                    Cont = Cont + 1
                Case QuestionType.MultiChoice
                    WS.Cells(Cont, 3) = "Multi Choice"
                    For Each AO As AnswerModel In Qs.Answers
                        WS.Cells(Cont, 4) = AO.AnswerText
                        Cont = Cont + 1
                    Next
                Case QuestionType.Chapter
                    WS.Cells(Cont, 3) = "Chapter"
                    WS.Rows(Cont).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
                    Cont = Cont + 1
                Case QuestionType.Enumeration
                    WS.Rows(Cont).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
                    WS.Cells(Cont, 3) = "Enumeration"
                    Cont = Cont + 1
                Case QuestionType.InfoText
                    WS.Cells(Cont, 3) = "Info Text"
                    WS.Rows(Cont).Interior.Color = ColorTranslator.ToOle(Color.LightGray)
                    Cont = Cont + 1
            End Select

        Next

        ' Give Answers:
        ' Answer received
        Cont = Cont + 1
        ' The answer-count row follows one blank row. For a Yes/No question at rows 2 and 3, a
        ' three-option choice question at rows 4 to 6 and a text question at row 7, Cont ends at 8
        ' and this row is 9.
        CPartner = Cont
        WS.Cells(CPartner, 1) = "Answer file received"


        ' Give Details about Partners:

        Dim ColP = 4
        ' Partner columns start at 5, after the options column.
        For Each Partner As SurveyPartnersModel In _partners
            ColP = ColP + 1
            WS.Cells(1, ColP) = Partner.PartnerCompany & vbCrLf & Partner.PartnerName
            WS.Columns(ColP).columnwidth = NumF

            WS.Cells(1, ColP).Orientation = 90

            ' Scan Answers received for partners
            For Each AnswerPartner As SurveyPartnersModel In SP
                'scn difference between Answerheader and partnerheader
                If AnswerPartner.PartnerId = Partner.PartnerId Then

                    Dim AH = AnswerHeader.loadAnswers(AnswerPartner.QQGUID)
                    Dim NB As Integer = AH.Count
                    WS.Cells(CPartner, ColP) = NB

                    For Each Ah1 As AnswerHeader In AH
                        Dim LQ = QuestionnaireSaveDB.LoadQuestionnairAnswers(Ah1.AID)
                        If Not IsNothing(LQ) Then
                            ' ContA must advance exactly as Cont did above for answers to land on
                            ' their question's rows. This holds only when each answered question
                            ' has the same type and options, in the same order, as the
                            ' questionnaire copy.
                            Dim ContA = 2
                            ' examine status of each question
                            For Each AQ As QuestionModel In LQ.Questions
                                ' Choice questions take one row per option of the answered
                                ' question, and each chosen option's row is marked.
                                If AQ.BehaviourType = QuestionType.MultiChoice Or AQ.BehaviourType = QuestionType.SingleChoice Then
                                    ' Selected options are stored as one string joined by "|". For
                                    ' example, "Red|Blue" marks the Red and Blue option rows and
                                    ' leaves the others blank. An unanswered choice (Nothing) marks none.
                                    Dim AW() As String = If(AQ.AnswerText Is Nothing, New String() {}, AQ.AnswerText.Split("|"c))
                                    For Each AOP As AnswerModel In AQ.Answers
                                        For Each Aw1 As String In AW
                                            If Aw1 = AOP.AnswerText Then
                                                ' Multi-choice selections are marked "O" and a
                                                ' single-choice selection "X". Several matching
                                                ' entries for one option just write the same mark
                                                ' again.
                                                If AQ.BehaviourType = QuestionType.MultiChoice Then
                                                    WS.Cells(ContA, ColP) = "O"
                                                Else
                                                    WS.Cells(ContA, ColP) = "X"
                                                End If
                                            End If
                                        Next
                                        ' Every option row is centered, whether it is marked or
                                        ' not.
                                        WS.Cells(ContA, ColP).HorizontalAlignment = XlVAlign.xlVAlignCenter
                                        ContA = ContA + 1
                                    Next
                                ElseIf AQ.BehaviourType = QuestionType.YesNo Then
                                    ' The stored answer is compared with the Yes and No labels
                                    ' translated into the question's language. An answer matching
                                    ' neither leaves both rows empty.
                                    Dim Y As String = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_YES, AQ.QM_language)
                                    Dim N As String = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_NO, AQ.QM_language)
                                    If AQ.AnswerText = Y Then
                                        WS.Cells(ContA, ColP) = "X"
                                        WS.Cells(ContA, ColP).HorizontalAlignment = XlVAlign.xlVAlignCenter
                                    ElseIf AQ.AnswerText = N Then
                                        ' A No answer is marked on the second of the question's
                                        ' two rows.
                                        WS.Cells(ContA + 1, ColP) = "X"
                                        WS.Cells(ContA + 1, ColP).HorizontalAlignment = XlVAlign.xlVAlignCenter
                                    End If
                                    ContA = ContA + 2
                                Else
                                    ' All other types, chapters and info texts included, take one
                                    ' row holding the raw answer text.
                                    WS.Cells(ContA, ColP) = AQ.AnswerText
                                    ContA = ContA + 1
                                End If

                            Next

                        End If

                        ' Only the first answer header of the first matching SP entry is shown.
                        Exit For
                    Next

                    Exit For
                End If

            Next


        Next

        'Format of one cell
        Dim maxC = WS.Cells(1, 1)
        Dim minC = WS.Cells(1, ColP)
        ' The header style covers A1 to the last partner column, or A1 to D1 when there are no
        ' partners.
        With WS.Range(maxC, minC)
            .Font.Bold = True
            .Font.Color = ColorTranslator.ToOle(Color.White)
            .Interior.Color = ColorTranslator.ToOle(Color.LightBlue)
        End With

    End Sub


  
End Class
