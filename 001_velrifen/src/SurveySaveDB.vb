' Data-access helpers for surveys, survey statuses and questionnaire headers, plus a small value
' type that describes a file dependency. SurveySaveDB's shared methods either run SQL through
' DBLayer directly or hand the work to SurveyDBDataParser, which turns records into model objects.
' loadQuestionnairList maps its records itself. DependencyInfo compares by value and keeps its
' hash code consistent with that comparison.
Imports ADODB
Imports System.Collections.ObjectModel


Public Class SurveySaveDB
    Public Shared Function loadStatusList() As ObservableCollection(Of SurveyStatusModel)
        ' laad alle gegevens uit de database en stop deze in een data
        ' container
        Dim rs As Recordset
        ' Statuses come back sorted by orderseq, so callers get them in display order.
        rs = DBLayer.execute_Query("SELECT * FROM  tbl_survey_status order by orderseq")
        Dim m As ObservableCollection(Of SurveyStatusModel)
        m = SurveyDBDataParser.DBToSurveyStatus(rs)
        ' Returns whatever the parser produced, including Nothing.
        If Not m Is Nothing Then
            Return m
        Else
            Return Nothing
        End If

    End Function

    Public Shared Function loadSurveys(Optional ByVal LoadClosed As Boolean = False) As ObservableCollection(Of SurveyModel)
        ' laad het overzicht data uit de db naar memory
        Dim sm As ObservableCollection(Of SurveyModel)
        sm = Nothing
        Dim outputsm As New ObservableCollection(Of SurveyModel)
        Dim sme As SurveyModel
        sm = SurveyDBDataParser.DBToSurvey()
        If Not sm Is Nothing Then
            ' Without LoadClosed, only surveys whose status is not exactly "CLOSED" are kept. For
            ' example, OPEN, CLOSED and DRAFT give OPEN and DRAFT. A Nothing from the parser still
            ' yields Nothing, not an empty list.
            If LoadClosed Then
                Return sm
            Else
                For Each sme In sm
                    If sme.SurveyStatus <> "CLOSED" Then
                        outputsm.Add(sme)
                    End If
                Next
                Return outputsm
            End If
        Else
            Return Nothing
        End If


    End Function
    Public Shared Function SaveSurvey(survey As SurveyModel) As String
        ' sla de inhoud van de surevy op in de database
        Return SurveyDBDataParser.SurveyToDB(survey)
    End Function
    Public Shared Function DeleteSurveys(ByVal sid As String) As String
        Return SurveyDBDataParser.RemoveSurveyFromDB(sid)
    End Function

    Public Shared Function loadQuestionnairList() As ArrayList
        ' hier wordt in alle gevallen de volledige lijst geladen
        ' maak een datacontainer aan
        Dim data As New ArrayList

        Dim rs As New Recordset
        rs = DBLayer.execute_Query("SELECT  [tbl_questlistheader].[qlID], [tbl_questlistheader].[qq_description], [tbl_questlistheader].[qq_Company], [tbl_questlistheader].[ql_type] FROM tbl_questlistheader ORDER BY [qq_description];")
        Dim m As New QuestionnaireModel

        ' A row whose GUID or fields fail to convert is skipped. The Catch also advances the
        ' cursor, so the loop cannot stall on a bad row.
        While rs.EOF = False

            Try
                m = New QuestionnaireModel
                m.QQGUID = Guid.Parse(rs.Fields(0).Value)
                m.Description = rs.Fields(1).Value
                m.QQCompany = rs.Fields(2).Value
                rs.MoveNext()
                data.Add(m)
            Catch ex As Exception
                rs.MoveNext()

            End Try
        End While
        Return data
    End Function

End Class


Public Class DependencyInfo

    Public Property FileName As String
    Public Property AliasName As String
    Public Property Version As String

    Public Sub New()


    End Sub
    Public Sub New(ByVal filename As String, ByVal version As String)
        Me.FileName = filename
        Me.Version = version

    End Sub
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        If obj.GetType().Equals(Me.GetType()) = False Then
            Return False
        End If
        ' Reaching this cast requires the same runtime type, not just a subclass, so the cast
        ' cannot fail.
        Dim objDI As DependencyInfo = CType(obj, DependencyInfo)
        If Not (Me.FileName = objDI.FileName) _
        Or Not (Me.Version = objDI.Version) _
         Or Not (Me.AliasName = objDI.AliasName) Then
            Return False
        End If
        Return True

    End Function
    Public Overrides Function GetHashCode() As Integer
        ' Nothing is hashed as an empty string. VB's string = treats Nothing and "" as equal, so
        ' objects that Equals matches also get the same hash.
        Return If(Me.FileName, "").GetHashCode() Xor If(Me.Version, "").GetHashCode() Xor If(Me.AliasName, "").GetHashCode()
    End Function

End Class
