' Turns ADO recordsets about partner–survey links into model objects and writes such links back.
' DBToPartnersSurvey reads a partner's links joined to their survey and questionnaire header,
' builds each survey with DBToSurvey, and attaches one partner loaded through
' PartnersSaveDB.loadPartner. DBToSurveyStatus maps the status lookup table. SurveyPartnerToDB
' inserts a link unless the survey/partner pair already exists, and SurveyPartnerFromDB reads one
' link back by its QQGUID. The two collection builders show exceptions through MainWindow.QCMsgBox
' and return what they have so far, while SurveyPartnerToDB and SurveyPartnerFromDB rethrow them.
Imports ADODB
Imports System.Collections.ObjectModel

Public Class PartnersSurveyDBDataParser

#Region "get partners Form db"
    ''' <summary>
    ''' Returns Nothing when the partner has no linked surveys. Otherwise it returns one model per
    ''' row, and all rows share the same PartnersModel instance.
    ''' </summary>
    Public Shared Function DBToPartnersSurvey(ByVal pid As String) As ObservableCollection(Of PartnersSurveyModel)
        Dim partnersurveys As ObservableCollection(Of PartnersSurveyModel) = Nothing
        'load details

        Dim rs As Recordset = execute_Query("SELECT * FROM (tbl_survey_partners INNER JOIN tbl_survey ON tbl_survey_partners.sID = tbl_survey.SID) INNER JOIN tbl_questlistheader ON tbl_survey.sqlID = tbl_questlistheader.qlID where   tbl_survey_partners.pID= '" & Replace(pid, "'", "''") & "'")

        Dim partnersurvey As PartnersSurveyModel = Nothing
        partnersurveys = New ObservableCollection(Of PartnersSurveyModel)
        Try
            If rs IsNot Nothing Then
                Do While rs.EOF = False
                    partnersurvey = New PartnersSurveyModel
                    ' The join makes SID and comment ambiguous, so qualified names are passed.
                    ' tbl_survey_partners.SID equals tbl_survey.SID by the join condition, and the
                    ' survey comment comes from tbl_survey while the link's own comment is read
                    ' just below.
                    partnersurvey.Survey = DBToSurvey(rs, "tbl_survey_partners.SID", "tbl_survey.comment")

                    'comment from tbl_survey_partners (QQ Comment)
                    If rs.Fields("tbl_survey_partners.comment").Value Is DBNull.Value = False Then
                        partnersurvey.Comment = rs.Fields("tbl_survey_partners.comment").Value.ToString
                    End If

                    If rs.Fields("slstatus").Value Is DBNull.Value = False Then
                        partnersurvey.Status = rs.Fields("slstatus").Value.ToString
                    End If

                    If rs.Fields("QQGUID").Value Is DBNull.Value = False Then
                        partnersurvey.QQGUID = rs.Fields("QQGUID").Value.ToString
                    End If

                    ' pid is overwritten with each row's partner id. The WHERE clause fixes pID,
                    ' so after the loop it holds the one partner every row belongs to, which is
                    ' used for the single loadPartner call.
                    pid = CStr(rs.Fields("pid").Value)
                    rs.MoveNext()
                    partnersurveys.Add(partnersurvey)
                Loop
            End If
            ' Returning Nothing here also skips the partner lookup, so an empty result costs only
            ' one query.
            If partnersurveys.Count = 0 Then
                Return Nothing
            End If
            ' Every row of the list belongs to that one partner.
            Dim partner = PartnersSaveDB.loadPartner(pid)
            For Each row In partnersurveys
                row.Partner = partner
            Next
        Catch ex As Exception
            ' After an error the collection built so far is returned, and its rows may lack their
            ' Partner if the failure happened before the assignment loop.
            MainWindow.QCMsgBox(ex, True)
        End Try

        Return partnersurveys
    End Function

    ''' <summary>
    ''' The survey of the current row: tbl_survey's columns and the qlID and qq_description of its
    ''' questionnaire header. sidField and commentField name tbl_survey's SID and comment, which a
    ''' join with tbl_survey_partners names by table.
    ''' </summary>
    Friend Shared Function DBToSurvey(ByVal rs As Recordset, ByVal sidField As String, ByVal commentField As String) As SurveyModel
        ' Each column is copied only when it is not DBNull, so NULL columns leave the SurveyModel
        ' defaults in place.
        Dim survey As New SurveyModel
        If rs.Fields("stext").Value Is DBNull.Value = False Then
            survey.SurveyText = rs.Fields("stext").Value.ToString
        End If
        If rs.Fields(sidField).Value Is DBNull.Value = False Then
            survey.SurveyId = rs.Fields(sidField).Value.ToString
        End If
        If rs.Fields("sstatus").Value Is DBNull.Value = False Then
            survey.SurveyStatus = rs.Fields("sstatus").Value.ToString
        End If
        If rs.Fields("sdate_begin").Value Is DBNull.Value = False Then
            ' The date goes through its text form and then CDate, so it is parsed with the current
            ' culture's date settings.
            survey.SurveyBeginDate = CDate(rs.Fields("sdate_begin").Value.ToString)
        End If
        If rs.Fields("sdate_end").Value Is DBNull.Value = False Then
            survey.SurveyEndDate = CDate(rs.Fields("sdate_end").Value.ToString)
        End If
        If rs.Fields("qlID").Value Is DBNull.Value = False Then
            survey.SurveySQLId = CStr(rs.Fields("qlID").Value) 'get short id
        End If

        If rs.Fields("qq_description").Value Is DBNull.Value = False Then
            survey.SurveyQQdescription = CStr(rs.Fields("qq_description").Value)
        End If

        'also get comment from tbl_survey
        If rs.Fields(commentField).Value Is DBNull.Value = False Then
            survey.SurveyComment = rs.Fields(commentField).Value.ToString
        End If
        Return survey
    End Function

    ''' <summary>
    ''' Returns an empty collection, never Nothing, when rs is Nothing or has no rows. Entries keep
    ''' the recordset's order, which loadStatusList sets by orderseq.
    ''' </summary>
    Public Shared Function DBToSurveyStatus(ByVal rs As Recordset) As ObservableCollection(Of SurveyPartnerStatusModel)

        Dim partnerStatus As ObservableCollection(Of SurveyPartnerStatusModel) = Nothing

        Dim status As SurveyPartnerStatusModel = Nothing
        partnerStatus = New ObservableCollection(Of SurveyPartnerStatusModel)
        Try
            If rs IsNot Nothing Then
                Do While rs.EOF = False
                    status = New SurveyPartnerStatusModel

                    If rs.Fields("pstatus").Value Is DBNull.Value = False Then
                        status.Status = rs.Fields("pstatus").Value.ToString
                    End If
                    If rs.Fields("description").Value Is DBNull.Value = False Then
                        status.description = rs.Fields("description").Value.ToString
                    End If


                    If rs.Fields("color").Value Is DBNull.Value = False Then
                        status.Color = rs.Fields("color").Value.ToString
                    End If

                    If rs.Fields("orderseq").Value Is DBNull.Value = False Then
                        ' CInt on the text throws for a non-numeric orderseq. The catch below then
                        ' returns only the statuses read before that row.
                        status.orderseq = CInt(rs.Fields("orderseq").Value.ToString)
                    End If

                    rs.MoveNext()
                    partnerStatus.Add(status)

                Loop
            End If

        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
        Return partnerStatus
    End Function
    Public Shared Function SurveyPartnerToDB(ByVal ps As PartnersSurveyModel) As Boolean
        Try

            ' Only one link per survey/partner pair is allowed. If a row already exists, nothing
            ' is inserted and the method returns False.
            If DBLayer.countQuery("select * from tbl_survey_partners where sID = '" & Replace(ps.Survey.SurveyId, "'", "''") & "' and pID = '" & Replace(ps.Partner.PartnerId, "'", "''") & "'") > 0 Then
                Return False
            End If


            ' An empty QQGUID gets a new GUID written onto ps itself, so after the call the
            ' caller's model holds the same key that is stored in the row.
            If MainWindow.Nz(ps.QQGUID, "") = "" Then
                ps.QQGUID = Guid.NewGuid.ToString
            End If
            Dim sb As Boolean = DBLayer.execute_Command(" insert into tbl_survey_partners (comment, sID, pID, slstatus, QQGUID) values('" & Replace(ps.Comment.ToString, "'", "''") & "','" & Replace(ps.Survey.SurveyId, "'", "''") & "','" & Replace(ps.Partner.PartnerId, "'", "''") & "','" & Replace(ps.Status, "'", "''") & "','" & Replace(ps.QQGUID, "'", "''") & "')")

            Return sb
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    'QQID in PartnersSurveyModel.QQGUID
    Public Shared Function SurveyPartnerFromDB(ByVal QQID As String) As PartnersSurveyModel
        Dim ps As New PartnersSurveyModel
        Try
            ' QQGUID identifies a single link row. ps is returned even when nothing matches, so an
            ' unknown QQID yields a model with only its default values.
            Dim rs As Recordset = execute_Query(" Select * from tbl_survey_partners where QQGUID = '" & Replace(QQID, "'", "''") & "'")

            If rs IsNot Nothing Then
                Dim c As Integer = 0
                Do While rs.EOF = False 'should only return 1 record
                    If rs.Fields("QQGUID").Value Is DBNull.Value = False Then
                        ps.QQGUID = rs.Fields("QQGUID").Value.ToString
                    End If
                    If rs.Fields("sID").Value Is DBNull.Value = False Then
                        ' sID must be GUID text here, because Guid.Parse throws a FormatException
                        ' otherwise, and the catch rethrows it.
                        ps.Survey.SurveyGUID = Guid.Parse(rs.Fields("sID").Value.ToString)
                    End If
                    If rs.Fields("pID").Value Is DBNull.Value = False Then
                        ps.Partner.PartnerId = rs.Fields("pID").Value.ToString
                    End If
                    If rs.Fields("slstatus").Value Is DBNull.Value = False Then
                        ps.Status = rs.Fields("slstatus").Value.ToString
                    End If
                    If rs.Fields("comment").Value Is DBNull.Value = False Then
                        ps.Comment = rs.Fields("comment").Value.ToString
                    End If
                    ' c counts the matching rows. With duplicates each row overwrites the fields,
                    ' so ps ends up holding the last row while the error message is shown.
                    c = c + 1
                    rs.MoveNext()
                Loop
                If c = 0 Then
                    MainWindow.LogEntry("No Survey for QQID " & QQID, MainWindow.LogTypes.LogTypInformation, "SurveyPartnerFromDB")
                ElseIf c <> 1 Then
                    MainWindow.QCMsgBox("Error: ambigous QQGUID " & QQID & " for tbl_survey_partners!", MainWindow.LogTypes.LogTypeError)

                End If

            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return ps
    End Function


#End Region

End Class
