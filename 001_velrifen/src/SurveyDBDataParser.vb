Imports ADODB
Imports System.Collections.ObjectModel

''' <summary>
''' Reads and writes tbl_survey rows and maps tbl_survey_status rows. A survey is read with the
''' qlID and description of its questionnaire header, which may be missing.
''' </summary>
Public Class SurveyDBDataParser

    Private Const SurveyQuery As String = "SELECT tbl_survey.*, tbl_questlistheader.qlID, tbl_questlistheader.qq_description FROM tbl_survey LEFT JOIN tbl_questlistheader ON tbl_survey.sqlID = tbl_questlistheader.qlID"

    ''' <summary>
    ''' Never returns Nothing: a Nothing recordset gives an empty collection, and an error is
    ''' shown and the rows read so far are returned.
    ''' </summary>
    Public Shared Function DBToSurveyStatus(ByVal rs As Recordset) As ObservableCollection(Of SurveyStatusModel)
        Dim statuses As New ObservableCollection(Of SurveyStatusModel)
        Try
            If rs IsNot Nothing Then
                Do While rs.EOF = False
                    Dim status As New SurveyStatusModel
                    QuestionnaireDBDataParser.ReadFields(rs, status, "", {"sstatus", "description", "released", "sent", "closed", "inprogress", "orderseq"},
                                                         {"Status", "description", "Released", "Sent", "Closed", "inprogress", "orderseq"})
                    statuses.Add(status)
                    rs.MoveNext()
                Loop
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
        Return statuses
    End Function

    ''' <summary>All surveys, ordered by text.</summary>
    Public Shared Function DBToSurvey() As ObservableCollection(Of SurveyModel)
        Return LoadSurveys(" ORDER BY tbl_survey.stext", {})
    End Function

    ''' <summary>The surveys that partner pid is not linked to; all of them when pid is Nothing.</summary>
    Public Shared Function loadSurvey_not_belong_to_pid(ByVal pid As String) As ObservableCollection(Of SurveyModel)
        Return LoadSurveys(" WHERE tbl_survey.SID NOT IN (SELECT sID FROM tbl_survey_partners WHERE pID = ?) ORDER BY tbl_survey.stext", {pid})
    End Function

    ''' <summary>
    ''' The survey with this SID, or the survey of the partner link whose QQGUID it is (the id that
    ''' the survey mails give the questionnaire); Nothing when there is none.
    ''' </summary>
    Public Shared Function DBTo1Survey(ByVal sid As String) As SurveyModel
        Return LoadSurveys(" WHERE tbl_survey.SID = ? OR tbl_survey.SID IN (SELECT sID FROM tbl_survey_partners WHERE QQGUID = ?)", {sid, sid}).FirstOrDefault
    End Function

    ''' <summary>
    ''' Never returns Nothing. A failed query gives an empty collection; an error while reading is
    ''' shown and the rows read so far are returned.
    ''' </summary>
    Private Shared Function LoadSurveys(ByVal whereAndOrder As String, ByVal values As Object()) As ObservableCollection(Of SurveyModel)
        Dim surveys As New ObservableCollection(Of SurveyModel)
        Dim rs As Recordset = DBLayer.execute_Query(SurveyQuery & whereAndOrder, values)
        Try
            If rs IsNot Nothing Then
                Do While rs.EOF = False
                    surveys.Add(PartnersSurveyDBDataParser.DBToSurvey(rs, "SID", "comment"))
                    rs.MoveNext()
                Loop
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
        Return surveys
    End Function

    ''' <summary>
    ''' Updates the survey's row, or inserts it; a survey without SurveyId first gets a new one.
    ''' Returns "" when saved, otherwise a short failure text (the error is shown).
    ''' </summary>
    Public Shared Function SurveyToDB(ByVal s As SurveyModel) As String
        If s.SurveyId = "" Then
            s.SurveyGUID = Guid.NewGuid
        End If
        If QuestionnaireDBDataParser.SaveRow("tbl_survey", {"SID", "stext", "sstatus", "sdate_begin", "sdate_end", "sqlID", "comment"},
                                             {s.SurveyId, s.SurveyText, s.SurveyStatus, s.SurveyBeginDate, s.SurveyEndDate, s.SurveySQLId, s.SurveyComment}) Is Nothing Then
            Return "save failed"
        End If
        Return ""
    End Function

    ''' <summary>Deletes the tbl_survey row; its partner links stay. "" when done, else a failure text.</summary>
    Public Shared Function RemoveSurveyFromDB(ByVal sid As String) As String
        If Not QuestionnaireDBDataParser.Run("DELETE FROM tbl_survey WHERE SID = ?", sid) Then
            Return "delete failed"
        End If
        Return ""
    End Function

End Class
