' Gives callers shared entry points for a partner's survey links: loading them, loading the list
' of link statuses, changing one link's status, and deleting a link. Loading goes through
' PartnersSurveyDBDataParser, while status changes and deletes run SQL directly through
' execute_Command with single quotes in every value doubled.
Imports ADODB
Imports System.Collections.ObjectModel

Public Class PartnersSurveysSaveDB

    Public Shared Function loadPartnerSurveys(ByVal pid As String) As ObservableCollection(Of PartnersSurveyModel)
        Dim retur As ObservableCollection(Of PartnersSurveyModel)
        Dim partnersurvey As ObservableCollection(Of PartnersSurveyModel) = Nothing

        partnersurvey = PartnersSurveyDBDataParser.DBToPartnersSurvey(pid)

        If partnersurvey Is Nothing = False Then
            retur = partnersurvey
        Else
            retur = Nothing
        End If
        Return retur
    End Function

    Public Shared Function loadStatusList() As ObservableCollection(Of SurveyPartnerStatusModel)
        Dim retur As ObservableCollection(Of SurveyPartnerStatusModel)
        Dim rs As Recordset = execute_Query("SELECT * FROM  tbl_survey_partner_status order by orderseq")

        Dim partnersurveystatus As ObservableCollection(Of SurveyPartnerStatusModel) = PartnersSurveyDBDataParser.DBToSurveyStatus(rs)

        If partnersurveystatus Is Nothing = False Then
            retur = partnersurveystatus
        Else
            retur = Nothing
        End If
        Return retur
    End Function
    Public Shared Function SetStatus(ByVal QQGUID As String, ByVal newstatus As String, Optional ByVal SID As String = "") As Boolean

        ' Updates only the link with this QQGUID. If that update fails, the method stops before
        ' touching the survey.
        Dim b As Boolean = execute_Command("UPDATE tbl_survey_partners set slstatus = '" & Replace(newstatus, "'", "''") & "' where QQGUID = '" & Replace(QQGUID, "'", "''") & "'")
        If b = False Then
            Return b
        End If
        If SID = "" Then
            ' When no SID is given, the survey is found from the link that was just updated.
            SID = LookUpQuery("select sID from tbl_survey_partners where QQGUID = '" & Replace(QQGUID, "'", "''") & "'", True)
        End If
        ' Counts the survey's links whose status still differs from the new one. For example, with
        ' three partners where two are already DONE and this one is set to DONE, the count is 0
        ' and tbl_survey.sstatus becomes DONE too. If one link were still OPEN, the survey would
        ' keep its status.
        Dim c As Integer = CInt(countQuery("select  * from tbl_survey_partners where slstatus <> '" & Replace(newstatus, "'", "''") & "' and sID = '" & Replace(SID, "'", "''") & "' "))
        If c = 0 Then
            b = execute_Command("UPDATE tbl_survey set sstatus = '" & Replace(newstatus, "'", "''") & "' where SID = '" & Replace(SID, "'", "''") & "'")
        End If
        ' b holds the survey update's result when that update ran, otherwise the link update's
        ' result. The log entry is keyed by QQGUID.
        If b = True Then
            MainWindow.LogEntry("Status changed to: " & newstatus, MainWindow.LogTypes.LogTypInformation, "Public Shared Function SetStatus", QQGUID, "QID")
        End If

        Return b
    End Function
    Public Shared Function SurveyPartnerDeleteDB(ps As PartnersSurveyModel) As String
        Return SurveyPartnerDeleteDB(ps.Survey.SurveyId, ps.Partner.PartnerId)

    End Function
    Public Shared Function SurveyPartnerDeleteDB(ByVal sID As String, ByVal pID As String) As String
        Dim sb As String = ""
        Try
            ' Removes the link for this survey/partner pair, and any exception is rethrown.
            Dim b As Boolean = execute_Command(" delete from tbl_survey_partners where  sID  = '" & Replace(sID, "'", "''") & "' and pID ='" & Replace(pID, "'", "''") & "'")
            If b = False Then
                Return ""
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return sb
    End Function

End Class
