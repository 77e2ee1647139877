' Holds the view-model classes for a question's answers, plus a few lookup helpers. loadAnswers
' reads answer headers from tbl_answerheader, newest answer date first, and hands the recordset to
' DBToAnswers, which builds an observable list. AnswerModel carries one editable answer line with
' its FormatingModel font settings. It reports its own removal through the Deleted event, which
' the owning question's Answers collection listens for. clsLanguage reads ISO language codes from
' tbl_langlist into IdNameItem entries and fills only Name.
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging
Imports System.ComponentModel

''' <summary>
''' Plain header record for one stored answer; its setters write the fields directly, so changing
''' them raises no PropertyChanged.
''' </summary>
Public Class AnswerHeader
    Inherits ViewModelBase

    Private _AID As String
    Public Property AID As String
        Get
            Return _AID
        End Get
        Set(ByVal value As String)
            _AID = value
        End Set
    End Property

    Private _adate As String = ""
    Public Property adate As String
        Get
            Return _adate
        End Get
        Set(ByVal value As String)
            _adate = value
        End Set
    End Property

    Private _comment As String = ""
    Public Property comment As String
        Get
            Return _comment
        End Get
        Set(ByVal value As String)
            _comment = value
        End Set
    End Property

    <Ioc.PreferredConstructor()>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Lists bound to these headers show the answer date text, which is empty when the column was
    ''' null.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return adate
    End Function

    Public Sub New(ByVal messenger As IMessenger)

        MyBase.New(messenger)
    End Sub

    ''' <summary>
    ''' Single quotes in qqID are doubled before it goes inside the quoted SQL literal, so O'B
    ''' becomes O''B. The result is Nothing only when DBToAnswers failed.
    ''' </summary>
    Public Shared Function loadAnswers(ByVal qqID As String) As ObjectModel.ObservableCollection(Of AnswerHeader)
        Dim aa As ObjectModel.ObservableCollection(Of AnswerHeader) = Nothing
        Dim RS As ADODB.Recordset = execute_Query("select * from tbl_answerheader where qqID ='" & Replace(qqID, "'", "''") & "' order by answerdate desc")
        aa = (DBToAnswers(RS))
        If (aa IsNot Nothing) Then
            Return aa
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads from the current cursor position to EOF and advances the cursor, so the recordset is
    ''' used up. A Nothing recordset gives an empty collection; any exception is shown to the user
    ''' and gives Nothing.
    ''' </summary>
    Public Shared Function DBToAnswers(ByVal rs As ADODB.Recordset) As ObjectModel.ObservableCollection(Of AnswerHeader)

        Dim ah As New ObjectModel.ObservableCollection(Of AnswerHeader)
        Try
            If (rs IsNot Nothing) Then
                While Not (rs.EOF)
                    Dim ohe As New AnswerHeader
                    ' A null aID becomes an empty string, since DBNull converts to empty text.
                    ohe._AID = rs.Fields("aID").Value.ToString

                    If (rs.Fields("answerdate").Value IsNot System.DBNull.Value) Then
                        ohe._adate = CStr(rs.Fields("answerdate").Value)
                    End If
                    ' The comment field is filled from the qqa_DateTime column; null columns leave
                    ' the empty default.
                    If (rs.Fields("qqa_DateTime").Value IsNot System.DBNull.Value) Then
                        ohe._comment = CStr(rs.Fields("qqa_DateTime").Value)
                    End If

                    ah.Add(ohe)

                    rs.MoveNext()
                End While
            End If
            Return ah
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
        End Try
        Return Nothing
    End Function


End Class
Public Class clsLanguage

    ''' <summary>
    ''' Chooses which activity flag of tbl_langlist filters the language list.
    ''' </summary>
    Enum LanguageMode
        <Description("System")>
        S
        <Description("Data")>
        D
    End Enum

    ''' <summary>
    ''' Mode D filters on active_data and every other mode on active_sys. Rows with a null isocode
    ''' are skipped, and codes are upper-cased, so de becomes DE. Errors are reported and return
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetQueryLanguages(ByVal mode As LanguageMode) As List(Of IdNameItem)

        Dim where As String = "active_data = true"
        If mode = LanguageMode.D Then
            where = "active_data = true"
        Else
            where = "active_sys = true"
        End If

        Try
            DBLayer.open_connection("")
            Dim rs As ADODB.Recordset = DBLayer.execute_Query("select * from tbl_langlist where " & where)

            Dim ary_lang As New List(Of IdNameItem)
            While Not (rs.EOF)
                If rs.Fields("isocode").Value IsNot System.DBNull.Value Then
                    Dim o As New IdNameItem
                    o.Name = rs.Fields("isocode").Value.ToString.ToUpper
                    ary_lang.Add(o)
                End If

                rs.MoveNext()
            End While
            Return ary_lang
        Catch ex As Exception
            MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypeError)
        End Try
        Return Nothing
    End Function
End Class
Public Class AnswerModel
    Inherits ViewModelBase

    Public Event Deleted As EventHandler

    ''' <summary>
    ''' ExecuteDeleteAnswerCommand raises this event; the owning QuestionModel handles Deleted by
    ''' removing this answer from its Answers.
    ''' </summary>
    Sub OnDelete()
        RaiseEvent Deleted(Me, EventArgs.Empty)
    End Sub



    Private _answerText As String
    Public Const AnswerTextPropertyName As String = "AnswerText"
    Public Property AnswerText() As String
        Get
            Return _answerText
        End Get
        Set(value As String)
            ' Each [br] marker is stored as a line feed, so a[br]b is kept as a, a line feed, then
            ' b; the getter returns the converted text.
            value = value.Replace("[br]", vbLf)

            [Set](AnswerTextPropertyName, _answerText, value)
        End Set
    End Property

    Private _fontStyle As FormatingModel
    Public Const FontStylePropertyName As String = "FontStyle"
    Public Property FontStyle() As FormatingModel
        Get
            Return _fontStyle
        End Get
        Set(value As FormatingModel)
            [Set](FontStylePropertyName, _fontStyle, value)
        End Set
    End Property

    Private _deleteAnswerCommand As RelayCommand

    Private _answerInternalId As Guid?
    Public Const AnswerInternalIdPropertyName As String = "AnswerInternalId"
    <Browsable(False)>
    <DisplayName("Answer Internal Id")>
    Public Property AnswerInternalId() As Guid?
        Get
            Return _answerInternalId
        End Get
        Set(value As Guid?)
            [Set](AnswerInternalIdPropertyName, _answerInternalId, value)
        End Set
    End Property

    Private Sub ExecuteDeleteAnswerCommand()

        OnDelete()
    End Sub

    ''' <summary>
    ''' Both constructors give the answer a fresh Guid, so answers get distinct internal ids unless
    ''' one is reassigned.
    ''' </summary>
    <Ioc.PreferredConstructor()>
    Public Sub New()
        Me.AnswerInternalId = Guid.NewGuid
    End Sub
    Public Sub New(ByVal messenger As IMessenger)

        MyBase.New(messenger)
        Me.AnswerInternalId = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' Reads the application-wide spell-check switch on every access; no notification is raised
    ''' when that switch changes.
    ''' </summary>
    Public ReadOnly Property QuestionTextSpellCheck() As Boolean
        Get
            Return MainWindow.SpellCheck
        End Get

    End Property

End Class

Public Class IdNameItem
    Public Sub New()

    End Sub

    Private m_id As System.Guid
    Public Property Id() As System.Guid
        Get
            Return m_id
        End Get
        Set(ByVal value As System.Guid)
            m_id = value
        End Set
    End Property

    Private m_name As String
    Public Property Name() As String
        Get
            Return m_name
        End Get
        Set(ByVal value As String)
            m_name = value
        End Set
    End Property
End Class

''' <summary>
''' Each setter notifies only when the value actually differs, because ViewModelBase.Set compares
''' first.
''' </summary>
Public Class FormatingModel
    Inherits ViewModelBase

    Private _fontName As String
    Public Const FontNamePropertyName As String = "FontName"
    Public Property FontName() As String
        Get
            Return _fontName
        End Get
        Set(value As String)
            [Set](FontNamePropertyName, _fontName, value)
        End Set
    End Property

    Private _fontSize As Integer
    Public Const FontSizePropertyName As String = "FontSize"
    Public Property FontSize() As Integer
        Get
            Return _fontSize
        End Get
        Set(value As Integer)
            [Set](FontSizePropertyName, _fontSize, value)
        End Set
    End Property

    Private _fontDecoration As String
    Public Const FontDecorationPropertyName As String = "FontDecoration"
    Public Property FontDecoration() As String
        Get
            Return _fontDecoration
        End Get
        Set(value As String)
            [Set](FontDecorationPropertyName, _fontDecoration, value)
        End Set
    End Property

    <Ioc.PreferredConstructor()>
    Public Sub New()
    End Sub
    Public Sub New(ByVal messenger As IMessenger)

        MyBase.New(messenger)
    End Sub
End Class
