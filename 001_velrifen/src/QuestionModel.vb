' Models one question of a questionnaire for binding and saving. A question owns an observable
' collection of AnswerModel items and hooks each added answer's Deleted event, so an answer can
' remove itself. It keeps the last accepted text and type so that Restore can reapply them.
' Read-only properties derive display values from the stored type, theme and answer, such as the
' default answer status, the PDF id and the translated type name. SaveQuestionDB maps the type to
' a behaviour code and hands the question to QuestionnaireDBDataParser for the question and
' language tables.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Ioc

Public Class QuestionModel
    Inherits ViewModelBase

    ''' <summary>
    ''' One flag shared by all questions; the AnswerText getter and setter raise it, and nothing in
    ''' this class clears it.
    ''' </summary>
    Public Shared answerChanged As Boolean = False
    <Browsable(False)>
    Public Property QM_language As String
        Get
            Return _QM_language
        End Get
        Set(value As String)
            _QM_language = value
        End Set
    End Property
    Private _QM_language As String
    ''' <summary>
    ''' _oldQuestionText and _oldQuestionType hold the last values accepted by the QuestionText and
    ''' BehaviourType setters; Restore and IsEventsEnabled read them.
    ''' </summary>
    Private _oldQuestionText As String
    Private _oldQuestionType As QuestionType

    Public Property isreadonly As Boolean
        Get
            Return _isreadonly
        End Get
        Set(value As Boolean)
            _isreadonly = value
        End Set
    End Property
    Private _isreadonly As Boolean = False

    <PreferredConstructor>
    Public Sub New()
        _questionInternalId = Guid.NewGuid   'If the user forgot to save his question or the question is not commited to the database , it can still find the answers 
        Me.Answers = New ObservableCollection(Of AnswerModel)()
        ' The handler is attached to this collection only; a collection assigned later through the
        ' Answers setter gets no handler, so its answers are not removed on delete.
        AddHandler Me.Answers.CollectionChanged, AddressOf Answers_CollectionChanged
    End Sub
    ''' <summary>
    ''' Only the text and type are taken from the loaded question, and QuestionInternalId stays
    ''' Nothing. If loading throws, Answers is still an empty collection.
    ''' </summary>
    Public Sub New(themeGUID As String, lang As String)

        Me.Answers = New ObservableCollection(Of AnswerModel)()
        AddHandler Me.Answers.CollectionChanged, AddressOf Answers_CollectionChanged
        Try
            Dim q As QuestionModel = QuestionnaireDBDataParser.DBToQuestion(themeGUID, lang)
            _questionText = q.QuestionText
            _behaviourType = q.BehaviourType
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try

    End Sub
    ''' <summary>
    ''' Only Add actions wire the Deleted handler; Replace and Reset do not. Removal does not detach
    ''' it, so a removed answer still refers to this question.
    ''' </summary>
    Private Sub Answers_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.Action = NotifyCollectionChangedAction.Add AndAlso e.NewItems IsNot Nothing Then
            For Each newItem As AnswerModel In e.NewItems
                AddHandler newItem.Deleted, AddressOf OnItemDeleted
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removing a sender that is no longer in the collection has no effect, so a repeated Deleted
    ''' event changes nothing.
    ''' </summary>
    Private Sub OnItemDeleted(sender As Object, e As EventArgs)
        Me.Answers.Remove(DirectCast(sender, AnswerModel))
    End Sub
    ''' <summary>
    ''' The <see cref="Parent" /> property's name.
    ''' </summary>
    Public Const ParentPropertyName As String = "Parent"


    ''' <summary>
    ''' Sets and gets the Parent property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    <Browsable(False)>
    Public Property Parent() As String
        Get
            Return _parent
        End Get
        Set(value As String)
            [Set](Of String)(ParentPropertyName, _parent, value)
        End Set
    End Property
    Private _parent As String
    ''' <summary>
    ''' The <see cref="FontStyle" /> property's name.
    ''' </summary>
    Public Const FontStylePropertyName As String = "FontStyle"


    ''' <summary>
    ''' Sets and gets the FontStyle property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    <Browsable(False)>
    Public Property FontStyle() As FormatingModel
        Get
            Return _fontStyle
        End Get
        Set(value As FormatingModel)
            [Set](Of FormatingModel)(FontStylePropertyName, _fontStyle, value)
        End Set
    End Property
    Private _fontStyle As FormatingModel


    ''' <summary>
    ''' The <see cref="QuestionId" /> property's name.
    ''' </summary>
    Public Const QuestionIdPropertyName As String = "QuestionId"

    Private _questionId As String
    ''' <summary>
    ''' Sets and gets the QuestionId property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    <Browsable(False)>
    <DisplayName("Question Id")> Public Property QuestionId() As String
        Get
            ' InfoText questions report an empty id to bindings; DirectQuestionId returns the
            ' stored id whatever the type.
            If _behaviourType = QuestionType.InfoText Then
                Return ""
            End If
            Return _questionId
        End Get
        Set(value As String)
            [Set](Of String)(QuestionIdPropertyName, _questionId, value)
        End Set
    End Property
    Public ReadOnly Property DirectQuestionId As String
        Get
            Return _questionId
        End Get
    End Property

    ''' <summary>
    ''' The <see cref="QuestionInternalId" /> property's name.
    ''' </summary>
    Public Const QuestionInternalIdPropertyName As String = "QuestionInternalId"

    Private _questionInternalId As Guid?
    ''' <summary>
    ''' Sets and gets the QuestionInternalId property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    <Browsable(False)>
    <DisplayName("Question Internal Id")> Public Property QuestionInternalId As Guid?
        Get
            Return _questionInternalId
        End Get
        Set(value As Guid?)
            [Set](Of Guid?)(QuestionInternalIdPropertyName, _questionInternalId, value)
        End Set
    End Property


    <Browsable(False)>
    <DisplayName("Question Internal Id plus Enumeration Theme ")> Public ReadOnly Property PDFQuestionInternalId As String
        Get
            ' Nz treats a Nothing theme like an empty one. With id g and theme T1 the result is
            ' g|T1; without a theme it is just g; an id of Nothing gives empty text.
            If MainWindow.Nz(_theme, "") = "" Then

                Return _questionInternalId.ToString
            Else
                Return _questionInternalId.ToString & "|" & _theme
            End If
        End Get
    End Property

    ''' <summary>
    ''' The <see cref="QuestionText" /> property's name.
    ''' </summary>
    Public Const QuestionTextPropertyName As String = "QuestionText"

    Private _questionText As String

    ''' <summary>
    ''' Sets and gets the QuestionText property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    <Browsable(False)>
    <DisplayName("Question Text")> Public Property QuestionText() As String
        Get
            Return _questionText
        End Get
        Set(value As String)
            ' On success the new text also becomes the restore point. If Set throws, the user is
            ' warned and the previous restore point is set back.
            Try
                [Set](Of String)(QuestionTextPropertyName, _questionText, value)
                _oldQuestionText = value
            Catch ex As Exception
                MainWindow.QCMsgBox("Invalid Text", MainWindow.LogTypes.LogTypeError)
                [Set](Of String)(QuestionTextPropertyName, _questionText, _oldQuestionText)
            End Try
        End Set
    End Property
    Public ReadOnly Property QuestionTextSpellCheck As Boolean
        Get
            Return MainWindow.SpellCheck
        End Get
    End Property

    ''' <summary>
    ''' Layout, theme and criteria values are plain fields; changing them raises no PropertyChanged.
    ''' </summary>
    Private _nlines As Integer = 0
    Private _nWidth As Integer = 0
    Private _theme As String
    Private _Criteria1 As String = ""
    Private _Criteria2 As String = ""

    <Browsable(False)> <DisplayName("NLINES")> Public Property nLines As Integer
        Get
            Return _nlines
        End Get
        Set(value As Integer)
            _nlines = value
        End Set
    End Property
    <Browsable(False)> <DisplayName("NWIDTH")> Public Property nWidth As Integer
        Get
            Return _nWidth
        End Get
        Set(value As Integer)
            _nWidth = value
        End Set
    End Property
    <Browsable(False)> <DisplayName("Theme")> Public Property Theme As String
        Get
            Return _theme
        End Get
        Set(value As String)
            _theme = value
        End Set
    End Property

    <Browsable(False)> <DisplayName("Criteria1")> Public Property Criteria1 As String
        Get
            Return _Criteria1
        End Get
        Set(value As String)
            _Criteria1 = value
        End Set
    End Property
    <Browsable(False)> <DisplayName("Criteria2")> Public Property Criteria2 As String
        Get
            Return _Criteria2
        End Get
        Set(value As String)
            _Criteria2 = value
        End Set
    End Property

    <Browsable(False)> <DisplayName("StatusAnswer")>
    Public Property StatusAnswer As String
        Get
            ' An unset status defaults by type, since VB compares Nothing as equal to an empty
            ' string. InfoText, Chapter and Enumeration give NR; every other type gives OPEN. A
            ' YesNo question without a status therefore reads as OPEN, and any stored status is
            ' returned as it is.
            If _status_answer = "" Then
                If _behaviourType = QuestionType.InfoText Then
                    Return "NR"
                ElseIf _behaviourType = QuestionType.Chapter Then
                    Return "NR"
                ElseIf _behaviourType = QuestionType.Enumeration Then
                    Return "NR"
                Else
                    Return "OPEN"
                End If
            Else
                Return _status_answer
            End If
        End Get
        Set(value As String)
            _status_answer = value
        End Set
    End Property
    <Browsable(False)> <DisplayName("StatusQuestion")> Public Property StatusQuestion As String
        Get
            Return _status_question
        End Get
        Set(value As String)
            _status_question = value
        End Set
    End Property
    <Browsable(False)> <DisplayName("StatusLanguage")> Public Property StatusLanguage As String
        Get
            Return _status_language
        End Get
        Set(value As String)
            _status_language = value
        End Set
    End Property
    Private _status_answer As String
    Private _status_language As String
    Private _status_question As String
    <DisplayName("lst")>
    <Browsable(False)> Public Property lst() As List(Of IdNameItem)
        Get
            Return _lst
        End Get
        Set(value As List(Of IdNameItem))
            _lst = value
        End Set
    End Property
    Private _lst As List(Of IdNameItem)
    ''' <summary>
    ''' The <see cref="BehaviourType" /> property's name.
    ''' </summary>
    Public Const BehaviourTypePropertyName As String = "BehaviourType"

    Private _behaviourType As QuestionType

    ''' <summary>
    ''' Sets and gets the BehaviourType property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    <DisplayName("Behaviour")>
    <Browsable(False)> Public Property BehaviourType() As QuestionType
        Get
            Return _behaviourType
        End Get
        Set(value As QuestionType)
            ' Set notifies only when the type changes, but the two explicit RaisePropertyChanged
            ' calls notify on every assignment, so the translated BehaviourType_str also
            ' refreshes.
            [Set](Of QuestionType)(BehaviourTypePropertyName, _behaviourType, value)
            _oldQuestionType = value
            RaisePropertyChanged(BehaviourTypePropertyName)
            RaisePropertyChanged("BehaviourType_str")
        End Set
    End Property
    <Browsable(False)> <DisplayName("BehaviourTypeStrInternal")>
    Public ReadOnly Property BehaviourTypeStrInternal As String
        Get

            Return _behaviourType.ToString()
        End Get
    End Property

    <Browsable(False)> <DisplayName("isThemaSubItem")>
    Public ReadOnly Property isThemaSubItem As String
        Get
            ' A Nothing theme also matches the empty case, because VB string comparison treats
            ' Nothing as empty. With a theme, a non-empty answer gives themaanswered; otherwise
            ' the result is thema.
            Select Case _theme
                Case ""

                    Return ""

                Case Else

                    If Not _answerText = "" Then
                        Return "themaanswered"
                    End If
                    Return "thema"
            End Select

        End Get
    End Property

    <Browsable(False)> <DisplayName("BehaviourType_str")>
    Public Property BehaviourType_str As String
        Get

            ' Reads the Description attribute of the current type and translates it into the
            ' current UI language. The translation falls back to the description text itself, and
            ' the enum name is used when there is no attribute.
            Dim att() As ComponentModel.DescriptionAttribute
            Dim txt As String = _behaviourType.ToString()
            Dim fi2 As System.Reflection.FieldInfo = _behaviourType.GetType().GetField(_behaviourType.ToString())
            att = CType(fi2.GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())
            If att.Length > 0 Then
                txt = TranslateHelper.Translate(att(0).Description, MainWindow.GetLanguage, att(0).Description)
            Else
                txt = _behaviourType.ToString()
            End If
            Return txt
        End Get
        Set(value As String)
            ' Checks each QuestionType member in turn and accepts either its raw description or
            ' the translation of it. Passing the translated text of MultiChoice's description
            ' selects MultiChoice; text that matches no member leaves the type unchanged.
            Dim samples As Array = [Enum].GetValues(GetType(velrifen.QuestionType))

            Dim s As String = ""
            For Each sample In samples
                Dim txt As String = sample.ToString()
                Dim att() As ComponentModel.DescriptionAttribute
                Dim fi2 As System.Reflection.FieldInfo = _behaviourType.GetType().GetField(sample.ToString())
                att = CType(fi2.GetCustomAttributes(GetType(ComponentModel.DescriptionAttribute), False), ComponentModel.DescriptionAttribute())
                If att.Length > 0 Then
                    txt = att(0).Description
                    s = TranslateHelper.Translate(att(0).Description, MainWindow.GetLanguage, att(0).Description)
                Else
                    txt = _behaviourType.ToString()
                End If
                If txt = value Or s = value Then
                    ' Set raises BehaviourType's notification; the direct field writes after it
                    ' keep _oldQuestionType in step with the new type.
                    [Set](Of QuestionType)(BehaviourTypePropertyName, _behaviourType, CType(CInt(sample), QuestionType))

                    _behaviourType = CType(CInt(sample), QuestionType)
                    _oldQuestionType = CType(CInt(sample), QuestionType)
                End If
            Next
        End Set
    End Property


    <Browsable(False)> Public Property Answers() As ObservableCollection(Of AnswerModel)
        Get
            Return _Answers
        End Get
        Set(value As ObservableCollection(Of AnswerModel))
            _Answers = value
        End Set
    End Property

    Private _Answers As ObservableCollection(Of AnswerModel)

    ''' <summary>
    ''' The <see cref="AnswerText" /> property's name.
    ''' </summary>
    Public Const AnswerTextPropertyName As String = "AnswerText"

    Private _answerText As String

    ''' <summary>
    ''' Sets and gets the AnswerText property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    <Browsable(False)> <DisplayName("AnswerText")> Public Property AnswerText As String
        Get
            ' Trace: Nothing fails both tests, because Nothing = "" is True in VB, so the flag
            ' stays as it was. An empty string passes the second test and sets it, as does any
            ' text, so every read of a non-Nothing answer raises the flag.
            If (Not _answerText = "") Or (Not _answerText Is Nothing) Then
                answerChanged = True
            End If
            Return _answerText
        End Get
        Set(value As String)
            ' Every assignment raises the flag, even when Set finds the value unchanged.
            answerChanged = True
            [Set](Of String)(AnswerTextPropertyName, _answerText, value)

        End Set
    End Property
    ''' <summary>
    ''' Shadows the base property only to hide it from property grids through Browsable(False).
    ''' </summary>
    <Browsable(False)>
    Public Shadows ReadOnly Property IsInDesignMode() As Boolean
        Get
            Return MyBase.IsInDesignMode
        End Get
    End Property

    Public Property OldQuestionText As String
        Get
            Return _oldQuestionText
        End Get
        Set(value As String)
            _oldQuestionText = value
        End Set
    End Property

    Private _eventsEnabled As Boolean = True
    Public Function IsEventsEnabled() As Boolean
        ' False until some text has become the restore point, and also while Restore runs.
        Return _oldQuestionText Is Nothing = False AndAlso _eventsEnabled
    End Function

    ''' <summary>
    ''' Reapplies the text and then the type with events flagged off, so handlers that check
    ''' IsEventsEnabled can ignore these changes; both setters still raise PropertyChanged.
    ''' </summary>
    Public Sub Restore()
        _eventsEnabled = False
        QuestionText = _oldQuestionText
        BehaviourType = _oldQuestionType
        _eventsEnabled = True
    End Sub
    ''' <summary>
    ''' Text and type go straight to the fields and raise no notification. The answers are the same
    ''' instances as in Orig, and adding them wires their Deleted event to this question as well, so
    ''' deleting one removes it from both collections.
    ''' </summary>
    Public Sub CopyFrom(Orig As QuestionModel)
        _questionText = Orig.QuestionText
        _behaviourType = Orig.BehaviourType
        For Each a As AnswerModel In Orig.Answers
            Answers.Add(a)
        Next
    End Sub

    Public Function SaveQuestionDB() As String
        SaveQuestionDB = ""
        Dim Query As String = ""
        Dim pline As String
        Dim pBehaviour As String
        pline = ""
        pBehaviour = ""
        ' FlatTextNumaric is folded into FlatTextNumeric before mapping, through the setter, so
        ' this change also notifies.
        If BehaviourType = QuestionType.FlatTextNumaric Then
            BehaviourType = QuestionType.FlatTextNumeric
        End If
        ' Only the structural and text-entry types get a line format from lines_format, and the
        ' three choice types save with an empty one. Any other type leaves both the behaviour code
        ' and the line format empty.
        Select Case BehaviourType
            Case QuestionType.Chapter
                pBehaviour = "CHAPTER"
                pline = QuestionnaireDBDataParser.lines_format(Me)
            Case QuestionType.Enumeration
                pBehaviour = "ENUM"
                pline = QuestionnaireDBDataParser.lines_format(Me)
            Case QuestionType.InfoText
                pBehaviour = "INFOTEXT"
                pline = QuestionnaireDBDataParser.lines_format(Me)
            Case QuestionType.DateField
                pBehaviour = "DATEFIELD"
                pline = QuestionnaireDBDataParser.lines_format(Me)
            Case QuestionType.FlatText
                pBehaviour = "FLATTEXT"
                pline = QuestionnaireDBDataParser.lines_format(Me)
            Case QuestionType.FlatTextNumeric
                pBehaviour = "FLATTEXTNUMERIC"
                pline = QuestionnaireDBDataParser.lines_format(Me)
            Case QuestionType.MultiChoice
                pBehaviour = "MULTICHOICE"
            Case QuestionType.SingleChoice
                pBehaviour = "SINGLECHOICE"
            Case QuestionType.YesNo
                pBehaviour = "YESNO"
        End Select
        ' Query starts empty and is passed to both saves: the question row first, then its text in
        ' QM_language. Whatever Query holds afterwards is returned.
        QuestionnaireDBDataParser.Save_tbl_question(Me, pBehaviour, pline, Query)
        QuestionnaireDBDataParser.Save_tbl_questionLang(Me, pBehaviour, pline, Query, QM_language)


        Return Query
    End Function
End Class
