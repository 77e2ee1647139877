' Holds bindable survey records and partner-status entries for an MVVM Light view layer. Nearly
' every setter goes through the base class's Set, which stores the value and raises
' PropertyChanged under the matching name constant only when the value actually changes.
' SurveyModel also uses state shared by all instances: a questionnaire cached in a Shared field on
' first read, and a Shared status list that it turns into key/value pairs. Partner lookups pass
' the survey id as a string to SurveyPartnersModel.loadSPartner_sid.
Imports System.Collections.ObjectModel
Imports ADODB
Imports GalaSoft.MvvmLight

Public Class SurveyModel
    Inherits GalaSoft.MvvmLight.ViewModelBase
    ''' <summary>
    ''' Shared across every SurveyModel, so the questionnaire is loaded once, using the SurveySQLId
    ''' of whichever instance first reads Questionnair, and that same object is returned for all
    ''' surveys afterwards, until a survey report resets it.
    ''' </summary>
    Public Shared SurveyQL As QuestionnaireModel
    ''' <summary>
    ''' Shared by every SurveyModel. SurveysStatusList reads it each time, so it must be filled
    ''' before that list is bound.
    ''' </summary>
    Public Shared SurveyStatus_List As New ObservableCollection(Of SurveyStatusModel)
    Public Const SurveyIdPropertyName As String = "SurveyId"
    ''' <summary>
    ''' One backing field for both SurveyId (string) and SurveyGUID (nullable Guid), so either
    ''' setter raises a change for "SurveyId".
    ''' </summary>
    Friend _SurveyId As Guid?
    Public Const SurveyQQdescriptionPropertyName As String = "SurveyQQdescription"
    Private _QQ_description As String
    Public Const SurveyTextPropertyName As String = "SurveyText"
    Friend _SurveyText As String
    Public Const SurveyStatusPropertyName As String = "SurveyStatus"
    Friend _SurveyStatus As String
    Public Const SurveyBeginDatePropertyName As String = "SurveyBeginDate"
    Friend _SurveyBeginDate As Date
    Public Const SurveyEndDatePropertyName As String = "SurveyEndDate"
    Friend _SurveyEndDate As Date
    Public Const SurveySQLIdPropertyName As String = "SurveySQLId"
    Private _SurveySQLId As String = New Guid().ToString
    Public Const SurveyCommentPropertyName As String = "SurveyComment"
    Friend _SurveyComment As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Hands the messenger to the base class. The parameterless constructor leaves the base default
    ''' in place.
    ''' </summary>
    Public Sub New(messenger As GalaSoft.MvvmLight.Messaging.IMessenger)
        MyBase.New(messenger)

    End Sub
    ''' <summary>
    ''' Returns the survey text, or Nothing if it was never set.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me._SurveyText
    End Function

#Region "partners"


    Public Property SurveyId As String
        Get
            ' A Nothing id gives an empty string, because Nullable.ToString returns "" when there
            ' is no value.
            Return _SurveyId.ToString
        End Get

        Set(value As String)
            ' Guid.Parse throws FormatException on an empty or malformed string, so a round trip
            ' of an unset id fails.
            Me.Set(SurveyIdPropertyName, _SurveyId, Guid.Parse(value))
        End Set
    End Property
    Public Property SurveyGUID As Guid?
        Get
            Return _SurveyId
        End Get
        Set(value As Guid?)
            Me.Set(SurveyIdPropertyName, _SurveyId, value)
        End Set
    End Property


    Public Property SurveyQQdescription As String
        Get
            Return Me._QQ_description
        End Get
        Set(ByVal value As String)
            Me.Set(SurveyQQdescriptionPropertyName, _QQ_description, value)
        End Set
    End Property
    Public Property SurveyText As String
        Get
            Return Me._SurveyText
        End Get
        Set(ByVal value As String)
            Me.Set(SurveyTextPropertyName, _SurveyText, value)
        End Set
    End Property
    Public Property SurveyStatus As String
        Get
            Return Me._SurveyStatus
        End Get
        Set(ByVal value As String)
            Me.Set(SurveyStatusPropertyName, _SurveyStatus, value)
        End Set
    End Property
    Public Property SurveyBeginDate As Date
        Get
            Return Me._SurveyBeginDate
        End Get
        Set(ByVal value As Date)
            Me.Set(SurveyBeginDatePropertyName, _SurveyBeginDate, value)
        End Set
    End Property
    Public ReadOnly Property Questionnair As QuestionnaireModel
        Get
            ' Loads only when the shared field is empty. Later instances reuse that object
            ' whatever their own SurveySQLId is.
            If IsNothing(SurveyQL) Then
                SurveyQL = QuestionnaireSaveDB.LoadQuestionnair(_SurveySQLId)
            End If
            Return SurveyQL
        End Get
    End Property
    Public ReadOnly Property SurveysStatusList As ArrayList
        Get
            ' Built anew on each read with key and value both set to the status text, so a
            ' selected value equals its displayed text. An empty shared list gives an empty
            ' ArrayList.
            Dim retsurvey As New ArrayList
            For Each survst In SurveyStatus_List
                retsurvey.Add(New DictionaryEntry(survst.Status, survst.Status))
            Next
            Return retsurvey
        End Get
    End Property
    Public Property SurveyEndDate As Date
        Get
            Return Me._SurveyEndDate
        End Get
        Set(ByVal value As Date)
            Me.Set(SurveyEndDatePropertyName, _SurveyEndDate, value)
        End Set
    End Property

    Public Property SurveySQLId As String
        Get
            Return _SurveySQLId
        End Get
        Set(value As String)
            ' Assigned directly without Set, so bindings get no change notice. A value set after
            ' the shared questionnaire has loaded has no effect on Questionnair.
            _SurveySQLId = value
        End Set
    End Property
    Public Property SurveyComment As String
        Get
            Return Me._SurveyComment
        End Get
        Set(ByVal value As String)
            Me.Set(SurveyCommentPropertyName, _SurveyComment, value)
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Passes SurveyId, which is an empty string when no id is set. It makes the same call as
    ''' loadSPartner_sid with the same defaults.
    ''' </summary>
    Friend Function GetPartners(Optional ByVal CREATEDonly As Boolean = True, Optional sStatus As String = "") As ObservableCollection(Of SurveyPartnersModel)
        Return SurveyPartnersModel.loadSPartner_sid(Me.SurveyId, CREATEDonly, sStatus)
    End Function
    Friend Function loadSPartner_sid(Optional ByVal CREATEDonly As Boolean = True, Optional sStatus As String = "") As ObservableCollection(Of SurveyPartnersModel)
        Return SurveyPartnersModel.loadSPartner_sid(Me.SurveyId, CREATEDonly, sStatus)
    End Function

End Class
''' <summary>
''' A partner status entry with description, color and ordering number. Its setters notify under the
''' name constants declared beside each field.
''' </summary>
Public Class SurveyPartnerStatusModel
    Inherits GalaSoft.MvvmLight.ViewModelBase

    Public Const SurveyStatusPropertyName As String = "Status"
    Private _Status As String
    ''' <summary>
    ''' The constant is lowercase to match the property name, so bindings on "description" receive
    ''' the notification.
    ''' </summary>
    Public Const SurveyDescriptionPropertyName As String = "description"
    Private _description As String
    Public Const SurveyColorPropertyName As String = "Color"
    Private _Color As String
    Public Const SurveyorderseqPropertyName As String = "orderseq"
    Private _orderseq As Integer
    Public Sub New()

    End Sub
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            Me.Set(SurveyStatusPropertyName, _Status, value)
        End Set
    End Property
    Public Property description As String
        Get
            Return _description
        End Get
        Set(value As String)
            Me.Set(SurveyDescriptionPropertyName, _description, value)
        End Set
    End Property
    Public Property Color As String
        Get
            Return _Color
        End Get
        Set(value As String)
            Me.Set(SurveyColorPropertyName, _Color, value)
        End Set
    End Property
    Public Property orderseq As Integer
        Get
            Return _orderseq
        End Get
        Set(value As Integer)
            Me.Set(SurveyorderseqPropertyName, _orderseq, value)
        End Set
    End Property
    ''' <summary>
    ''' Shows the status code, so lists of these entries display their Status.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Status
    End Function
End Class
