''' <summary>
''' Holds one question's ID, text and type with an integer count for each status; callers fill and
''' read every property.
''' </summary>
Public Class QuestionSummary
    Public Property ID As String
    Public Property QuestionText As String
    Public Property PASSED As Integer
    Public Property OPEN As Integer
    Public Property FAILED As Integer
    Public Property NR As Integer
    Public Property PENDING As Integer
    Public Property REQUEST As Integer

    Public Property BType As QuestionType
    ''' <summary>
    ''' Starts as Nothing because no initializer or constructor creates it, so callers must assign
    ''' it before adding answers.
    ''' </summary>
    Public Property Answers As ObjectModel.ObservableCollection(Of AnswerModel)
End Class
