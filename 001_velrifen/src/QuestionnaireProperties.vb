''' <summary>
''' A plain holder with no change notification. QAction and QActionKey start as empty strings, while
''' the other fields start as Nothing.
''' </summary>
Public Class QuestionnaireProperties
    ''' <summary>
    ''' Backing fields for QChapter, QProperty and QValue; each setter stores the incoming value as
    ''' given, with no validation, trimming or conversion.
    ''' </summary>
    Private _XChapter As String
    Private _XProperty As String
    Private _XValue As String

    Public Property QChapter() As String
        Get
            Return _XChapter
        End Get
        Set(value As String)
            _XChapter = value
        End Set
    End Property

    Public Property QProperty() As String
        Get
            Return _XProperty
        End Get
        Set(value As String)
            _XProperty = value
        End Set
    End Property

    Public Property QValue() As String
        Get
            Return _XValue
        End Get
        Set(value As String)
            _XValue = value
        End Set
    End Property
    ''' <summary>
    ''' The empty-string default holds only until a caller assigns Nothing through QAction, so
    ''' readers may still receive Nothing.
    ''' </summary>
    Private _Xaction As String = ""
    Public Property QAction() As String
        Get
            Return _Xaction
        End Get
        Set(value As String)
            _Xaction = value
        End Set
    End Property
    ''' <summary>
    ''' As with QAction, setting QActionKey to Nothing overrides its empty-string default.
    ''' </summary>
    Private _XactionKey As String = ""
    Public Property QActionKey() As String
        Get
            Return _XactionKey
        End Get
        Set(value As String)
            _XactionKey = value
        End Set
    End Property
End Class
