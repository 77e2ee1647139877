' Models partners (company, name, e-mail, phone, status and title) and their link to surveys, for
' data binding. PartnersModel raises change notifications through ViewModelBase.Set and accepts
' updates by property name through SetValue. It also offers key/value lists for drop-downs and
' shows its enum title as translated description text. SurveyPartnersModel wraps a loaded
' PartnersModel in its partner property; after loadSPartner_sid reads the survey join, it copies
' the inner partner's fields onto its own inherited properties. PartnersSurveyModel pairs a survey
' with a partner, plus a link id, status and comment.
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Ioc
Imports GalaSoft.MvvmLight.Messaging
Imports System.ComponentModel

Public Class PartnersModel
    Inherits GalaSoft.MvvmLight.ViewModelBase

    ''' <summary>
    ''' Enum member names offered by PartnerTitleList; only the parameterless constructor fills this
    ''' list.
    ''' </summary>
    Private _title_list As New ObjectModel.ObservableCollection(Of String)

    ''' <summary>
    ''' Each name constant is both the PropertyChanged name and the key that SetValue switches on;
    ''' the language constant's value is the lower-case word language, which matches the property
    ''' name.
    ''' </summary>
    Public Const PartnerIdPropertyName As String = "PartnerId"
    Private _PartnerId As String
    Public Const PartnerlanguagePropertyName As String = "language"
    Private _language As String = ""
    Public Const PartnerCompanyPropertyName As String = "PartnerCompany"
    Private _PartnerCompany As String
    Public Const PartnerNamePropertyName As String = "PartnerName"
    Private _PartnerName As String
    Public Const PartnerEmailPropertyName As String = "PartnerEmail"
    Private _PartnerEmail As String
    Public Const PartnerTelephonePropertyName As String = "PartnerTelephone"
    Private _PartnerTelephone As String
    Public Const PartnerStatusPropertyName As String = "PartnerStatus"
    Private _PartnerStatus As String
    Public Const PartnerTitlePropertyName As String = "PartnerTitle"
    Private _PartnerTitle As PartnerTitle

    ''' <summary>
    ''' Besides adding the title names, every parameterless construction calls loadStatusList again
    ''' and replaces the shared _SLStatusList. _PartnerId starts as an empty string rather than
    ''' Nothing.
    ''' </summary>
    <Ioc.PreferredConstructor()>
    Public Sub New()
        _title_list.Add(NameOf(PartnerTitle.MALE))
        _title_list.Add(NameOf(PartnerTitle.FEMALE))
        _title_list.Add(NameOf(PartnerTitle.COMPANY))
        _SLStatusList = PartnersSurveysSaveDB.loadStatusList
        _PartnerId = ""

    End Sub

    ''' <summary>
    ''' Updates a property from its name, for example when mapping columns. Nothing is stored as an
    ''' empty string. An unknown name is reported to the user and returns False; a known name
    ''' returns True even when the value did not change.
    ''' </summary>
    Public Function SetValue(ByVal PropertyName As String, ByVal value As String) As Boolean
        If IsNothing(value) Then
            value = ""
        End If

        Select Case PropertyName
            Case PartnerlanguagePropertyName
                [Set](PropertyName, _language, value)
            Case PartnerIdPropertyName
                [Set](PropertyName, _PartnerId, value)
            Case PartnerCompanyPropertyName
                [Set](PropertyName, _PartnerCompany, value)
            Case PartnerNamePropertyName
                [Set](PropertyName, _PartnerName, value)
            Case PartnerEmailPropertyName
                [Set](PropertyName, _PartnerEmail, value)
            Case PartnerTelephonePropertyName
                [Set](PropertyName, _PartnerTelephone, value)
            Case PartnerStatusPropertyName
                [Set](PropertyName, _PartnerStatus, value)
            Case "PartnerTitle_str"
                ' The property is passed ByRef, so VB writes the result back through the
                ' PartnerTitle_str setter, which maps the description text onto the enum.
                [Set](PropertyName, PartnerTitle_str, value)

            Case Else
                MainWindow.QCMsgBox("Field not supported: " & PropertyName & "!", MainWindow.LogTypes.LogTypeError)
                Return False
        End Select
        Return True
    End Function


    ''' <summary>
    ''' Yields, for example, Acme / Smith; a Nothing part shows as empty text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _PartnerCompany & " / " & _PartnerName
    End Function
    ''' <summary>
    ''' Unlike the parameterless constructor, this one adds no title names and leaves _PartnerId as
    ''' Nothing, so PartnerTitleList is empty for such instances.
    ''' </summary>
    Public Sub New(ByVal messenger As IMessenger)

        MyBase.New(messenger)
    End Sub
    Public Property PartnerId() As String
        Get
            Return _PartnerId
        End Get
        Set(ByVal value As String)
            [Set](PartnerIdPropertyName, _PartnerId, value)
        End Set
    End Property
    Public Property language() As String
        Get
            Return _language
        End Get
        Set(ByVal value As String)
            [Set](PartnerlanguagePropertyName, _language, value)
        End Set
    End Property
    Public Property PartnerCompany() As String
        Get
            Return _PartnerCompany
        End Get
        Set(ByVal value As String)
            [Set](PartnerCompanyPropertyName, _PartnerCompany, value)
        End Set
    End Property
    Public Property PartnerName() As String
        Get
            Return _PartnerName
        End Get
        Set(ByVal value As String)
            [Set](PartnerNamePropertyName, _PartnerName, value)
        End Set
    End Property
    Public Property PartnerEmail() As String
        Get
            Return _PartnerEmail
        End Get
        Set(ByVal value As String)
            [Set](PartnerEmailPropertyName, _PartnerEmail, value)
        End Set
    End Property
    Public Property PartnerTelephone() As String
        Get
            Return _PartnerTelephone
        End Get
        Set(ByVal value As String)
            [Set](PartnerTelephonePropertyName, _PartnerTelephone, value)
        End Set
    End Property
    Public Property PartnerStatus() As String
        Get
            Return _PartnerStatus
        End Get
        Set(ByVal value As String)
            [Set](PartnerStatusPropertyName, _PartnerStatus, value)
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list on every read; each entry uses the same name as both key and value.
    ''' </summary>
    Public ReadOnly Property PartnerTitleList() As ArrayList
        Get
            Dim ary As New ArrayList

            For Each item As String In _title_list
                ary.Add(New KeyValuePair(Of String, String)(item, item))
            Next

            Return ary
        End Get
    End Property

    Public ReadOnly Property PartnerStatusList() As ArrayList
        Get
            Return GetPartnerStatusList()
        End Get
    End Property

    ''' <summary>
    ''' The three statuses are fixed in code; the local collection only feeds the loop.
    ''' </summary>
    Public Shared Function GetPartnerStatusList() As ArrayList


        Dim _title_list As New ObjectModel.ObservableCollection(Of String)
        _title_list.Add("ACTIVE")
        _title_list.Add("INACTIVE")
        _title_list.Add("DELETED")

        Dim ary As New ArrayList

        For Each item As String In _title_list
            ary.Add(New KeyValuePair(Of String, String)(item, item))
        Next

        Return ary
    End Function

    ''' <summary>
    ''' Shared by all instances and replaced on each parameterless construction; SLStatusList reads
    ''' whatever was loaded last.
    ''' </summary>
    Public Shared _SLStatusList As New ObjectModel.ObservableCollection(Of SurveyPartnerStatusModel)
    Public ReadOnly Property SLStatusList() As ArrayList
        Get
            Dim ary As New ArrayList
            For Each sps As SurveyPartnerStatusModel In _SLStatusList
                ary.Add(New KeyValuePair(Of String, String)(sps.Status, sps.Status))
            Next
            Return ary
        End Get
    End Property

    Public Property PartnerTitle() As PartnerTitle
        Get
            Return _PartnerTitle
        End Get
        Set(value As PartnerTitle)

           ' Set raises PropertyChanged for PartnerTitle only; PartnerTitle_str is not notified
           ' here.
           [Set](PartnerTitlePropertyName, _PartnerTitle, value)
            Return
        End Set
    End Property


    ''' <summary>
    ''' Reads the Description attribute of the current enum member and passes it through
    ''' TranslateHelper; a member without one shows its plain name.
    ''' </summary>
    Public Property PartnerTitle_str() As String
        Get
            Dim tit As String = _PartnerTitle.ToString()
            Dim fi As System.Reflection.FieldInfo = _PartnerTitle.GetType().GetField(_PartnerTitle.ToString())

            Dim members() As DescriptionAttribute = DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())

            If (members.Length > 0) Then
                tit = TranslateHelper.Translate(members(0).Description)
            Else
                tit = _PartnerTitle.ToString()
            End If
            Return tit
        End Get
        Set(value As String)
            ' Tries every PartnerTitle member and compares the value with that member's
            ' untranslated Description, not the translated text the getter returns. A match sets
            ' _PartnerTitle; no match leaves the title unchanged.
            For Each e As [Enum] In [System].Enum.GetValues(GetType(PartnerTitle))
                Dim tit As String = e.ToString()
                Dim fi As System.Reflection.FieldInfo = _PartnerTitle.GetType().GetField(e.ToString())
                Dim members() As DescriptionAttribute = DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())

                If (members.Length > 0) Then
                    tit = members(0).Description
                Else
                    tit = _PartnerTitle.ToString()
                End If
                If (tit = value) Then
                    [Set](PartnerTitlePropertyName, _PartnerTitle, CType(e, PartnerTitle))
                    _PartnerTitle = CType(e, PartnerTitle)
                End If
            Next

        End Set
    End Property

End Class

Public Class SurveyPartnersModel
    Inherits PartnersModel

    ''' <summary>
    ''' The base constructor runs first, so the title list and the shared status list are filled
    ''' before the empty inner partner is created.
    ''' </summary>
    <Ioc.PreferredConstructor()>
    Public Sub New()


        _partner = New PartnersModel
    End Sub

    Public Overrides Function ToString() As String
        ' Shows the inner partner's id rather than the inherited PartnerId, though
        ' loadSPartner_sid makes the two equal.
        Return _partner.PartnerId
    End Function

    ''' <summary>
    ''' QQGUID and slstatus are plain fields without change notification; slstatus holds the link
    ''' status read from tbl_survey_partners.
    ''' </summary>
    Private _QQGUID As String
    Public Property QQGUID() As String
        Get
            Return _QQGUID
        End Get
        Set(ByVal value As String)
            _QQGUID = value
        End Set
    End Property
    Private _slstatus As String
    Public Property slstatus() As String
        Get
            Return _slstatus
        End Get
        Set(ByVal value As String)
            _slstatus = value
        End Set
    End Property

    Private _partner As PartnersModel
    Public Property partner() As PartnersModel
        Get
            Return _partner
        End Get
        Set(ByVal value As PartnersModel)
            _partner = value
        End Set
    End Property

    ''' <summary>
    ''' The sid is quote-escaped into the WHERE clause, and rows are parsed by
    ''' PartnersDBDataParser.DBToSPartner. By default only links with slstatus CREATED are kept.
    ''' With CREATEDonly False, a non-empty sStatus keeps just that status, and an empty one keeps
    ''' every link. For links CREATED and SENT, the default returns the first, (False, SENT) returns
    ''' the second, and (False, "") returns both.
    ''' </summary>
    Public Shared Function loadSPartner_sid(ByVal sid As String, Optional ByVal CREATEDonly As Boolean = True, Optional ByVal sStatus As String = "") As ObjectModel.ObservableCollection(Of SurveyPartnersModel)
        'Get partners from DB
        Dim oc As New ObjectModel.ObservableCollection(Of SurveyPartnersModel)

        Dim RSq As ADODB.Recordset = execute_Query("SELECT tbl_partners.pID, tbl_partners.pCompany, tbl_partners.PName, tbl_partners.pEMail, tbl_partners.pTelephone, tbl_partners.pStatus, tbl_partners.title, tbl_partners.isocode, tbl_survey_partners.QQGUID, tbl_survey_partners.sID,  tbl_survey_partners.slstatus FROM tbl_survey_partners INNER JOIN tbl_partners ON tbl_survey_partners.pID = tbl_partners.pID WHERE (((tbl_survey_partners.sID)='" & Replace(sid, "'", "''") & "'));")
        oc = PartnersDBDataParser.DBToSPartner(RSq)

        If CREATEDonly Then
            ' Items to drop are gathered first and removed afterwards, because removing from a
            ' collection inside its own For Each throws.
            Dim CREATEDstatus As New List(Of SurveyPartnersModel)

            For Each sp As SurveyPartnersModel In oc
                If sp.slstatus <> "CREATED" Then
                    CREATEDstatus.Add(sp)
                End If
            Next

            For Each sp As SurveyPartnersModel In CREATEDstatus
                oc.Remove(sp)
            Next

        ElseIf sStatus <> "" Then
            ' Same two-pass removal, with the requested status in place of CREATED.
            Dim CREATEDstatus As New List(Of SurveyPartnersModel)

            For Each sp As SurveyPartnersModel In oc
                If sp.slstatus <> sStatus Then
                    CREATEDstatus.Add(sp)
                End If
            Next

            For Each sp As SurveyPartnersModel In CREATEDstatus
                oc.Remove(sp)
            Next

        End If

        ' Copying goes through the inherited setters, so each change raises PropertyChanged on the
        ' outer object and bindings to it show the partner's data; language is not copied.
        For Each sp As SurveyPartnersModel In oc
            sp.PartnerId = sp.partner.PartnerId
            sp.PartnerCompany = sp.partner.PartnerCompany
            sp.PartnerEmail = sp.partner.PartnerEmail
            sp.PartnerName = sp.partner.PartnerName
            sp.PartnerStatus = sp.partner.PartnerStatus
            sp.PartnerTelephone = sp.partner.PartnerTelephone
            sp.PartnerTitle = sp.partner.PartnerTitle

        Next

        If (oc IsNot Nothing) Then
            Return oc
        End If
        Return Nothing

    End Function

End Class

Public Class PartnersSurveyModel
    Inherits ViewModelBase

    ''' <summary>
    ''' A single shared value for every PartnersSurveyModel instance, not per link.
    ''' </summary>
    Public Shared language As String

    ''' <summary>
    ''' Only this constructor creates the Survey and Partner objects; the messenger overload leaves
    ''' both as Nothing.
    ''' </summary>
    <Ioc.PreferredConstructor()>
    Public Sub New()


        _Survey = New SurveyModel
        _Partner = New PartnersModel
    End Sub

    Public Sub New(ByVal messenger As IMessenger)

        MyBase.New(messenger)
    End Sub
    Public Const SurveyPropertyName As String = "Survey"

    Private _Survey As SurveyModel
    Public Property Survey() As SurveyModel
        Get
            Return _Survey
        End Get
        Set(ByVal value As SurveyModel)
            [Set](SurveyPropertyName, _Survey, value)
        End Set
    End Property

    Public Const PartnerPropertyName As String = "Partner"

    Private _Partner As PartnersModel
    Public Property Partner() As PartnersModel
        Get
            Return _Partner
        End Get
        Set(ByVal value As PartnersModel)
            [Set](PartnerPropertyName, _Partner, value)
        End Set
    End Property

    ''' <summary>
    ''' QQGUID, Status and Comment each raise PropertyChanged only when the new value differs.
    ''' </summary>
    Public Const QQGUIDPropertyName As String = "QQGUID"

    Private _QQGUID As String
    Public Property QQGUID() As String
        Get
            Return _QQGUID
        End Get
        Set(ByVal value As String)
            [Set](QQGUIDPropertyName, _QQGUID, value)
        End Set
    End Property

    Public Const StatusPropertyName As String = "Status"

    Private _Status As String
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            [Set](StatusPropertyName, _Status, value)
        End Set
    End Property

    Public Const CommentPropertyName As String = "Comment"

    Private _Comment As String
    Public Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal value As String)
            [Set](CommentPropertyName, _Comment, value)
        End Set
    End Property

End Class
