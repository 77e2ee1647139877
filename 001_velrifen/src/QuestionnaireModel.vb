' Holds one questionnaire's header data and its ordered list of questions as an MVVM Light view
' model, and keeps the dotted question numbers such as "1", "1.1" and "2" in step with the list.
' Header setters go through the base class [Set], so bound views are notified of changes. Adding
' or removing questions fires onCollectionChanged, which numbers a freshly inserted line from its
' predecessor. levelUpNumbering and levelDownNumbering change one question's depth and then call
' levelReNumbering, which rewrites every number and enumeration theme from top to bottom.
' saveToDataBase strips empty lines, which also renumbers, then stamps the creator fields and
' hands the model to QuestionnaireSaveDB.
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Ioc
Imports GalaSoft.MvvmLight.CommandWpf
Imports System.ComponentModel
Imports GalaSoft.MvvmLight.Messaging
Imports System.Collections.ObjectModel

Public Class QuestionnaireModel
    Inherits ViewModelBase

#Region "Properties"
    Private questionId As Integer = 1

    'Structure to deternmine the total Number
    '*In QuestionView besteht die TotalNo Struktur der Datenbindung werden die Fragen durchnumeriert - 
    ' und zur anzeige gebracht 1.0 - 1.1 etc. - sowie "Hauptfragen" mit 1 2 etc. unterschieden

    Public Enum ModeTypes
        ''' <summary>
        ''' The integer values 0 to 3 are used as indexes into sModeTypes, so a new mode needs a
        ''' code at the same position there.
        ''' </summary>
        EditMode = 0
        AnswerMode = 1
        ArchiveMode = 2
        Deleted = 3
    End Enum

    ''' <summary>
    ''' BrowsableAttribute(False) keeps the property out of property grids; both constructors create
    ''' this collection and subscribe to its CollectionChanged.
    ''' </summary>
    <Browsable(False)>
    Public Property Questions As ObservableCollection(Of QuestionModel)

    Private _QuestionnaireMode As ModeTypes
    Public Property QuestionnaireMode As ModeTypes
        Get
            Return _QuestionnaireMode
        End Get
        Set(ByVal value As ModeTypes)
            _QuestionnaireMode = value
        End Set
    End Property

    ''' <summary>
    ''' Short codes in the same order as ModeTypes: index 0 is EditMode ("QQ"), 1 is AnswerMode
    ''' ("QQA") and so on.
    ''' </summary>
    Private Shared sModeTypes() As String = New String() {"QQ", "QQA", "ARC", "DEL"}


    Public Property QuestionnaireModeString As String
        Get
            ' Indexes by the enum's integer value, so a mode outside 0 to 3 would throw
            ' IndexOutOfRangeException.
            Return sModeTypes(_QuestionnaireMode)
        End Get
        Set(ByVal value As String)
            ' Scans every mode for the one whose code equals value; a code that matches none, such
            ' as "XYZ", leaves the current mode unchanged, and no change notification is raised
            ' either way.
            Dim arr As Array = System.Enum.GetValues(GetType(ModeTypes))
            For Each val As ModeTypes In arr
                Dim check As String = sModeTypes(val)
                If check = value Then
                    _QuestionnaireMode = val
                End If

            Next


        End Set
    End Property

    ''' <summary>
    ''' Property-name constants like this one are the names passed to [Set] and used in
    ''' PropertyChanged notifications.
    ''' </summary>
    Public Const IsRunModePropertyName As String = "IsRunMode"

    <Browsable(False)>
    Public Function IsRunMode() As Boolean
        ' AnswerMode and ArchiveMode count as run mode; EditMode and Deleted both give False.
        If _QuestionnaireMode = ModeTypes.AnswerMode Then
            Return True
        ElseIf _QuestionnaireMode = ModeTypes.ArchiveMode Then
            Return True
        ElseIf _QuestionnaireMode = ModeTypes.EditMode Then
            Return False
        Else : Return False
        End If
    End Function

    Public Const QQGUIDPropertyName As String = "QQGUID"
    Private _QQGUID As Nullable(Of Guid)
    <Browsable(False)>
    <DisplayName("QQGUID")>
    Public Property QQGUID() As Nullable(Of Guid)
        Get
            Return _QQGUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            ' MVVM Light's [Set] assigns the field and raises PropertyChanged only when the new
            ' value differs from the old one.
            [Set](QQGUIDPropertyName, _QQGUID, value)
        End Set
    End Property

    Public Const QQAGUIDPropertyName As String = "QQAGUID"
    Private _QQAGUID As Nullable(Of Guid)
    <DisplayName("QQAGUID")>
    <Browsable(False)>
    Public Property QQAGUID() As Nullable(Of Guid)
        Get
            Return _QQAGUID
        End Get
        Set(ByVal value As Nullable(Of Guid))
            [Set](QQAGUIDPropertyName, _QQAGUID, value)
        End Set
    End Property

    Public Const DescriptionPropertyName As String = "Description"
    Private _description As String = ""
    <Browsable(False)>
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            [Set](DescriptionPropertyName, _description, value)
        End Set
    End Property
    '*Bei Questionnaire Ebene "QQ" also Ersteller
    Public Const QQNamePropertyName As String = "QQName"
    Private _qqname As String = ""
    <Browsable(False)>
    Public Property QQName() As String
        Get
            Return _qqname
        End Get
        Set(ByVal value As String)
            [Set](QQNamePropertyName, _qqname, value)
        End Set
    End Property
    '*Bei Questionnaire Ebene "QQA" also Answerer

    Public Const QQANamePropertyName As String = "QQAName"
    Private _qqaname As String = ""
    <Browsable(False)>
    Public Property QQAName() As String
        Get
            Return _qqaname
        End Get
        Set(ByVal value As String)
            [Set](QQANamePropertyName, _qqaname, value)
        End Set
    End Property

    Public Const QQAPartnerTitlePropertyName As String = "QQAPartnerTitle"
    Private _QQAPartnerTitle As PartnerTitle
    Public Property QQAPartnerTitle() As PartnerTitle
        Get
            Return _QQAPartnerTitle
        End Get
        Set(ByVal value As PartnerTitle)
            [Set](QQAPartnerTitlePropertyName, _QQAPartnerTitle, value)
        End Set
    End Property

    Public Const QQEmailPropertyName As String = "QQEmail"
    Private _qqemail As String = ""
    <Browsable(False)>
    Public Property QQEmail() As String
        Get
            Return _qqemail
        End Get
        Set(ByVal value As String)
            [Set](QQEmailPropertyName, _qqemail, value)
        End Set
    End Property

    Public Const QQAEmailPropertyName As String = "QQAEmail"
    Private _qqaemail As String = ""
    <Browsable(False)>
    Public Property QQAEmail() As String
        Get
            Return _qqaemail
        End Get
        Set(ByVal value As String)
            [Set](QQAEmailPropertyName, _qqaemail, value)
        End Set
    End Property

    Public Const DateAndTimePropertyName As String = "DateAndTime"
    ''' <summary>
    ''' Kept as text; saveToDataBase fills it from CStr(Now), so its format follows the current
    ''' culture.
    ''' </summary>
    Private _dateAndTime As String = ""
    <Browsable(False)>
    Public Property DateAndTime() As String

        Get
            Return _dateAndTime
        End Get
        Set(ByVal value As String)
            [Set](DateAndTimePropertyName, _dateAndTime, value)
        End Set
    End Property

    Public Const QQTelphonePropertyName As String = "QQTelphone"
    Private _qqtelphone As String = ""
    <Browsable(False)>
    Public Property QQTelphone() As String
        Get
            Return _qqtelphone
        End Get
        Set(ByVal value As String)
            [Set](QQTelphonePropertyName, _qqtelphone, value)
        End Set
    End Property

    Public Const QQATelphonePropertyName As String = "QQATelphone"
    Private _qqatelphone As String = ""
    <Browsable(False)>
    Public Property QQATelphone() As String
        Get
            Return _qqatelphone
        End Get
        Set(ByVal value As String)
            [Set](QQATelphonePropertyName, _qqatelphone, value)
        End Set
    End Property

    Public Const QQCompanyPropertyName As String = "QQCompany"
    Private _qqcompany As String = ""
    <Browsable(False)>
    Public Property QQCompany() As String
        Get
            Return _qqcompany
        End Get
        Set(ByVal value As String)
            [Set](QQCompanyPropertyName, _qqcompany, value)
        End Set
    End Property

    Public Const QQACompanyPropertyName As String = "QQACompany"
    Private _qqacompany As String = ""
    <Browsable(False)>
    Public Property QQACompany() As String
        Get
            Return _qqacompany
        End Get
        Set(ByVal value As String)
            [Set](QQACompanyPropertyName, _qqacompany, value)
        End Set
    End Property

    Public Const LKPropertyName As String = "LK"
    Private _LK As String = ""
    <Browsable(False)>
    Public Property LK() As String
        Get
            Return _LK
        End Get
        Set(ByVal value As String)
            [Set](LKPropertyName, _LK, value)
        End Set
    End Property

    Public Const QQALKPropertyName As String = "QQALK"
    Private _QQALK As String = ""
    <Browsable(False)>
    Public Property QQALK() As String
        Get
            Return _QQALK
        End Get
        Set(ByVal value As String)
            [Set](QQALKPropertyName, _QQALK, value)
        End Set
    End Property

    Public Const XIDPropertyName As String = "XID"
    ''' <summary>
    ''' Unlike the other string fields, XID starts as Nothing rather than an empty string.
    ''' </summary>
    Private _XID As String
    <Browsable(False)>
    Public Property XID() As String
        Get
            Return _XID
        End Get
        Set(ByVal value As String)
            [Set](XIDPropertyName, _XID, value)
        End Set
    End Property

    Public Const XNAMEPropertyName As String = "XNAME"
    Private _XNAME As String = ""
    <Browsable(False)>
    Public Property XNAME() As String
        Get
            Return _XNAME
        End Get
        Set(ByVal value As String)
            [Set](XNAMEPropertyName, _XNAME, value)
        End Set
    End Property

    Public Const LANGUAGEPropertyName As String = "LANGUAGE"
    Private _LANGUAGE As String = ""
    <Browsable(False)>
    Public Property LANGUAGE() As String
        Get
            Return _LANGUAGE
        End Get
        Set(ByVal value As String)
            [Set](LANGUAGEPropertyName, _LANGUAGE, value)
        End Set
    End Property

    Public Const QCTYPEPropertyName As String = "QCTYPE"
    ''' <summary>
    ''' The only header field with a non-empty default.
    ''' </summary>
    Private _QCTYPE As String = "QUE"
    <Browsable(False)>
    Public Property QCTYPE() As String
        Get
            Return _QCTYPE
        End Get
        Set(ByVal value As String)
            [Set](QCTYPEPropertyName, _QCTYPE, value)
        End Set
    End Property


    Public Const QCVERSIONPropertyName As String = "QCVERSION"
    Private _QCVERSION As String = ""
    <Browsable(False)>
    Public Property QCVERSION() As String
        Get
            Return _QCVERSION
        End Get
        Set(ByVal value As String)
            [Set](QCVERSIONPropertyName, _QCVERSION, value)
        End Set
    End Property


#End Region

#Region "Initialization and Event handlers"

    ''' <summary>
    ''' PreferredConstructor tells MVVM Light's SimpleIoc to use this parameterless constructor when
    ''' it builds the model.
    ''' </summary>
    <PreferredConstructor()>
    Public Sub New()
        Questions = New ObservableCollection(Of QuestionModel)
        ' The handler has to be attached right after the collection is created, so every later
        ' Add, Insert or RemoveAt renumbers.
        AddHandler Questions.CollectionChanged, AddressOf onCollectionChanged
        ' Every new questionnaire starts out editable; the messenger constructor gets the same
        ' mode because EditMode is the enum's zero value.
        _QuestionnaireMode = ModeTypes.EditMode
    End Sub

    '*Events for handling "On Paste" new lines and keeping track on renumbering of questions.
    Private Sub onCollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        ' Starts at 1 because a new line is numbered from the question just above it; the first
        ' question has no predecessor.
        For i = 1 To Questions.Count - 1
            Try
                ' A question without an id is treated as newly inserted, for example pasted, and
                ' needs a number.
                If Questions(i).DirectQuestionId Is Nothing Then
                    Dim q As QuestionModel = Questions(i - 1)
                    Dim level As Integer = 0
                    ' Example: if the previous id is "2.3", lst becomes {"2","3"}, level is 1 and
                    ' the new question gets "2.4".
                    Dim lst() As String = splitNumbering(q.DirectQuestionId)

                    Dim parent As Integer = -1
                    level = lst.Length - 1
                    ' Only the deepest part is incremented, so the new line becomes a sibling of
                    ' the line above it.
                    lst(level) = (Integer.Parse(lst(level)) + 1).ToString

                    Questions(i).QuestionId = rebuildNumbering(lst, lst.Length)
                    If level <> 0 Then
                        ' For "2.4" the parent is 2; at top level, such as "3" becoming "4", it
                        ' stays -1, which means every later question is shifted.
                        parent = lst(level - 1)
                    End If
                    ' Shifts the following questions by one to make room: with parent 2, a later
                    ' "2.4" becomes "2.5"; with no parent, "4.1" becomes "5.1".
                    For ii = i + 1 To (Questions.Count - 1)
                        lst = splitNumbering(Questions(ii).DirectQuestionId)

                        If (lst.Length < level - 1) Then
                        Else
                            If parent <> -1 Then
                                If lst.Length + 1 >= level Then
                                    ' Only siblings under the same parent move; "3.1" is left
                                    ' alone when the parent is 2.
                                    If lst(level - 1) = parent Then
                                        lst(level) = (Integer.Parse(lst(level)) + 1).ToString
                                    End If
                                End If
                            Else
                                ' At top level the first part of every following id is
                                ' incremented, so their sub-numbers travel with them.
                                lst(level) = (Integer.Parse(lst(level)) + 1).ToString
                            End If

                            Questions(ii).QuestionId = rebuildNumbering(lst, lst.Length)
                        End If
                    Next

                End If
            Catch ex As Exception
            End Try

        Next
    End Sub
    ''' <summary>
    ''' A missing id is read as "1". Example: "2.1.3" gives {"2","1","3"} and "4" gives {"4"}.
    ''' </summary>
    Private Function splitNumbering(ByVal number As String) As String()
        If IsNothing(number) Then
            number = "1"
        End If
        Dim res() As String
        If number.Contains(".") Then
            res = number.Split(".")
        Else
            Dim a As String() = New String(0) {}
            a(0) = number
            res = a
        End If
        Return res
    End Function

    ''' <summary>
    ''' Joins the parts with dots and removes one trailing ".0": {"3","0"} gives "3", {"1","2","0"}
    ''' gives "1.2", but "1.0.0" gives "1.0".
    ''' </summary>
    Private Function rebuildNumbering(ByVal numberlst As String(), ByVal numberOflevels As Integer) As String
        Dim res As String = ""
        Dim top As Integer = 1
        For Each n As String In numberlst
            If res = "" Then
                res = res & n
            Else
                res = res & "." & n
            End If
            If top = numberOflevels Then
                ' Results of two characters or fewer, such as "0" or "12", are returned before the
                ' ".0" check, which needs at least three characters.
                If res.Length <= 2 Then
                    Return res
                ElseIf res.Substring(res.Length - 2, 2) = ".0" Then
                    res = res.Substring(0, res.Length - 2)
                End If
            End If
        Next
        If res.Length <= 2 Then
            Return res
        End If
        If res.Substring(res.Length - 2, 2) = ".0" Then
            res = res.Substring(0, res.Length - 2)
        End If
        Return res

    End Function
#End Region

    ''' <summary>
    ''' Hands the messenger to ViewModelBase; the mode field keeps its default, EditMode.
    ''' </summary>
    Public Sub New(ByVal messenger As IMessenger)

        MyBase.New(messenger)
        Questions = New ObservableCollection(Of QuestionModel)
        AddHandler Questions.CollectionChanged, AddressOf onCollectionChanged
    End Sub

    Public Sub levelUpNumbering(ByVal qm As QuestionModel) 'levels the numbering of a question one level up

        Try
            Dim level As Integer = 0
            Dim lst() As String = splitNumbering(qm.QuestionId)

            Dim parent As Integer = -1
            ' level is the index of the parent part, the part that is incremented to lift the
            ' question out of its group.
            level = lst.Length - 2

            ' A top-level id such as "3" has no parent level to move into, so nothing changes.
            If lst.Length <= 1 Then
                Exit Sub
            End If
            lst(level) = (Integer.Parse(lst(level)) + 1).ToString
            ' Example: "1.2.3" becomes {"1","3","0"}, which rebuilds to "1.3"; "2.3" becomes
            ' {"3","0"} and then "3".
            lst(level + 1) = 0
            qm.QuestionId = rebuildNumbering(lst, lst.Length)
            If level <> 0 Then
                parent = lst(level - 1)
            End If
            Dim top As Integer = 1

            ' Walks the questions after qm and moves later siblings from the old group along with
            ' it.
            For ii = Questions.IndexOf(qm) + 1 To (Questions.Count - 1)
                lst = splitNumbering(Questions(ii).QuestionId)

                ' Nothing is shifted when qm ends at top level or when a later id has too few
                ' parts to hold the level being changed.
                If ((level + 1 > lst.Count) Or (level = 0)) Then
                Else

                    If parent <> -1 Then
                        ' Only ids that share qm's grandparent part are renumbered; the sub-part
                        ' is then refilled from the running counter top.
                        If lst(level - 1) = parent Then
                            lst(level) = (Integer.Parse(lst(level)) + 1).ToString
                            If level + 1 < lst.Count Then
                                lst(level + 1) = top
                                top = top + 1
                            Else
                                top = 0
                            End If
                        End If
                    Else
                        lst(level) = (Integer.Parse(lst(level)) + 1).ToString
                    End If

                    Questions(ii).QuestionId = rebuildNumbering(lst, lst.Length)
                End If
            Next
        Catch ex As Exception
        End Try


        ' Runs even when the loop above failed, because the full renumbering repairs whatever the
        ' partial shift left behind.
        levelReNumbering(qm)
    End Sub

    Public Sub levelDownNumbering(ByVal qm As QuestionModel) 'levels the numbering of a question one level down
        Dim level As Integer = 0
        ' Appending ".1" turns the question into the first child of its previous sibling: "3"
        ' becomes {"3","1"} and then "2.1", and "2.2" becomes "2.1.1".
        Dim lst() As String = splitNumbering(qm.QuestionId & ".1")
        Dim parent As Integer = -1
        level = lst.Length - 2

        If lst.Length <= 1 Then
            Exit Sub
        End If
        ' An empty id such as "" gives {"","1"}, and there is nothing to decrement.
        If lst(level) = "" Then
            Exit Sub
        End If
        ' A part of 0 cannot be decremented without going negative, so the question stays where it
        ' is.
        If (Integer.Parse(lst(level))) = 0 Then
            Exit Sub
        End If
        lst(level) = (Integer.Parse(lst(level)) - 1).ToString

        qm.QuestionId = rebuildNumbering(lst, lst.Length)
        If level <> 0 Then
            parent = lst(level - 1)
        End If

        ' Renumbering afterwards settles the new child's number and the numbers of the questions
        ' after it.
        levelReNumbering(qm)

    End Sub

    ''' <summary>
    ''' Rebuilds each number from the one before it, so the result depends only on the order of the
    ''' list and how deep each id is.
    ''' </summary>
    Public Sub levelReNumbering(ByVal selected_qm As QuestionModel) 'levels the numbering of all questions again
        Try

            Dim enumID As String = ""
            Dim enumPos As Integer
            Dim pointer As Integer
            ' An info text at the top is numbered "0" so that the first real question can still be
            ' "1".
            If Questions(0).BehaviourType = QuestionType.InfoText Then
                Questions(0).QuestionId = "0"
            Else
                Questions(0).QuestionId = "1"
            End If

            Dim top As Integer = 1
            ' The previous question's id is read after it has been renumbered in the step before,
            ' so fixes spread down the list.
            For pointer = 1 To (Questions.Count - 1)
                Dim myList() As String = splitNumbering(Questions(pointer).DirectQuestionId)
                Dim mylist2() As String = splitNumbering(Questions(pointer - 1).DirectQuestionId)
                Dim iterate As String = Questions(pointer).DirectQuestionId
                Dim iterate2 As String = Questions(pointer - 1).DirectQuestionId
                ' Remembers the latest Enumeration question; following questions nested under its
                ' id get its internal id as their Theme, and all others get an empty Theme.
                If Questions(pointer).BehaviourType = QuestionType.Enumeration Then
                    enumID = Questions(pointer).DirectQuestionId
                    enumPos = pointer
                ElseIf isunder(enumID, Questions(pointer).DirectQuestionId) Then
                    Questions(pointer).Theme = Questions(enumPos).QuestionInternalId.ToString
                Else
                    Questions(pointer).Theme = ""
                End If
                ' An info text takes over the previous question's number rather than using a
                ' number of its own.
                If Questions(pointer).BehaviourType = QuestionType.InfoText Then
                    Questions(pointer).QuestionId = iterate2
                ElseIf myList.Length = mylist2.Length Then
                    Try
                        mylist2(mylist2.Length - 1) = (Integer.Parse(mylist2(mylist2.Length - 1)) + 1).ToString
                    Catch ex As Exception
                    End Try
                    Questions(pointer).QuestionId = rebuildNumbering(mylist2, mylist2.Length)
                ElseIf myList.Length < mylist2.Length Then

                    ' Shallower: current "5" after "2.3" is padded to "5.0" only so the depths
                    ' match; the previous id is then cut to one part, {"2"}, and incremented to
                    ' "3".
                    While myList.Length < mylist2.Length
                        iterate = iterate & ".0"
                        myList = splitNumbering(iterate)
                    End While

                    If myList.Length = mylist2.Length Then
                        ' Sized to the current question's real depth, so only that many leading
                        ' parts of the previous id are kept.
                        Dim myArr(splitNumbering(Questions(pointer).DirectQuestionId).Length - 1) As String
                        For i = 0 To myArr.Length - 1
                            myArr(i) = mylist2(i)
                        Next
                        iterate2 = iterate2.Substring(0, Questions(pointer).DirectQuestionId.Length)


                        mylist2 = myArr
                        mylist2(splitNumbering(Questions(pointer).DirectQuestionId).Length - 1) = (Integer.Parse(mylist2(splitNumbering(Questions(pointer).QuestionId).Length - 1)) + 1).ToString

                        Questions(pointer).QuestionId = rebuildNumbering(mylist2, mylist2.Length)
                    End If

                ElseIf myList.Length > mylist2.Length Then


                    ' Deeper: previous "2" is padded to {"2","0"} and then incremented, so "2.5"
                    ' after "2" becomes "2.1".
                    While mylist2.Length < myList.Length
                        iterate2 = iterate2 & ".0"
                        mylist2 = splitNumbering(iterate2)
                    End While

                    If myList.Length = mylist2.Length Then
                        mylist2(mylist2.Length - 1) = (Integer.Parse(mylist2(mylist2.Length - 1)) + 1).ToString

                        Questions(pointer).QuestionId = rebuildNumbering(mylist2, mylist2.Length)

                    End If

                End If

            Next

        Catch ex As Exception

            ' Any error during renumbering is shown to the user with QCMsgBox rather than being
            ' thrown to the caller.
            MainWindow.QCMsgBox(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Counts only questions with text, passing each text through MainWindow.Nz with "" as the
    ''' default.
    ''' </summary>
    Public Function QCount() As Integer
        QCount = 0
        For Each q As QuestionModel In Questions
            If MainWindow.Nz(q.QuestionText, "") <> "" Then
                QCount = QCount + 1
            End If
        Next
        Return QCount
    End Function

    Public Sub RemoveEmptyLines()
        ' Runs backwards so that RemoveAt does not shift indexes that have not been visited yet;
        ' every removal also fires onCollectionChanged.
        For pointer = Questions.Count - 1 To 0 Step -1
            Dim text As String = Questions(pointer).QuestionText
            If String.IsNullOrEmpty(text) Then
                Questions.RemoveAt(pointer)
            Else
                For p = Questions(pointer).Answers.Count - 1 To 0 Step -1
                    Dim t As String = Questions(pointer).Answers(p).AnswerText
                    If String.IsNullOrEmpty(t) Then
                        Questions(pointer).Answers.RemoveAt(p)
                    End If
                Next
            End If

        Next
        ' levelReNumbering reads Questions(0), so it runs only when at least one question is left.
        If Questions.Count > 0 Then
            levelReNumbering(Questions(0))
        End If

    End Sub

    ''' <summary>
    ''' Returns the description, so lists that show the model directly display its description.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _description
    End Function

    ''' <summary>
    ''' A prefix test on whole number parts: "2.1" is under "2", "20" is not. An empty
    ''' currentEnumID means no enumeration has been seen yet, and the result is False.
    ''' </summary>
    Private Function isunder(ByVal currentEnumID As String, ByVal DirectQuestionId As String) As Boolean

        Dim x As Integer = currentEnumID.Length

        If x = 0 Then
            Return False
        ElseIf x > DirectQuestionId.Length Then
            Return False
        ElseIf (DirectQuestionId & ".").Substring(0, x + 1) = currentEnumID & "." Then
            Return True
        Else
            Return False
        End If

    End Function

    Friend Function Clone() As QuestionnaireModel
        ' Delegates the whole copy to QuestionnaireCloner.
        Return QuestionnaireCloner.Clone(Me)
    End Function

    ''' <summary>
    ''' Copies the header through the public setters, so change notifications fire, and appends a
    ''' clone of each source question. Existing questions are kept, and a Nothing source changes
    ''' nothing.
    ''' </summary>
    Friend Sub CloneFrom(ByVal Source As QuestionnaireModel)
        If Source IsNot Nothing Then
            QQCompany = Source.QQCompany
            QQACompany = Source.QQACompany
            LANGUAGE = Source.LANGUAGE
            QuestionnaireMode = Source.QuestionnaireMode
            DateAndTime = Source.DateAndTime
            Description = Source.Description
            QQEmail = Source.QQEmail
            QQAEmail = Source.QQAEmail
            QQGUID = Source.QQGUID
            QQAGUID = Source.QQAGUID
            LK = Source.LK
            QQName = Source.QQName
            QQAName = Source.QQAName
            QQALK = Source.QQALK
            QQTelphone = Source.QQTelphone
            QQATelphone = Source.QQATelphone
            XID = Source.XID
            XNAME = Source.XNAME
            QCVERSION = Source.QCVERSION
            For Each item In Source.Questions
                Me.Questions.Add(QuestionnaireCloner.Clone(item))
            Next

        End If
    End Sub

    ''' <summary>
    ''' When saving is disabled in LocalSettings, nothing is changed; otherwise the model is
    ''' cleaned, stamped and written before any message is shown.
    ''' </summary>
    Public Sub saveToDataBase(ByVal silent As Boolean, Optional qlMode As ModeTypes = ModeTypes.EditMode)
        'This logic is on Model Part -  to clean code 
        If Not LocalSettings.enableDB Then
            ' A silent call skips every message box, including this warning.
            If Not silent Then MainWindow.QCMsgBox(TranslateHelper.Translate(TranslationConstants.DB_NOT_ENABL), MainWindow.LogTypes.LogTypWarning)
        Else
            ' Empty questions and answers are removed and the list is renumbered before saving, so
            ' the stored numbers have no gaps.
            RemoveEmptyLines()
            If Not Me Is Nothing Then

                ' The creator fields are overwritten with the local user's settings on every save.
                QQCompany = LocalSettings.company
                QQName = LocalSettings.username
                QQEmail = LocalSettings.email
                QQTelphone = LocalSettings.telephone

                DateAndTime = CStr(Now)
                Dim res As String
                res = QuestionnaireSaveDB.SaveQuestionnair(Me)
                ' On "ERROR" the method returns at once and skips the saved message.
                If res = "ERROR" Then
                    Return
                Else
                    If Not silent Then
                        ' Any other non-empty result still counts as saved, but the user first
                        ' gets the TXT_SOME_Q notice.
                        If res <> "" Then
                            MainWindow.QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_SOME_Q))
                        End If
                    End If
                End If
            End If
            ' The confirmation shows the mode code from QuestionnaireModeString, such as "QQ",
            ' followed by the description.
            If Not silent Then
                MainWindow.QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_SAVED) & " " & QuestionnaireModeString & " : " & Description)
            End If
        End If
    End Sub
End Class
