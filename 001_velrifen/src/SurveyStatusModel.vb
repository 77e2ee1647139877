Imports GalaSoft.MvvmLight

''' <summary>
''' Each setter goes through ViewModelBase.Set, which assigns and raises PropertyChanged only when
''' the new value differs, so reassigning the same value notifies nothing.
''' </summary>
Public Class SurveyStatusModel
    Inherits ViewModelBase

    ''' <summary>
    ''' The <see cref="Status" /> property's name.
    ''' </summary>
    Public Const SurveyStatusPropertyName As String = "Status"

    Private _Status As String
    ''' <summary>
    ''' Sets and gets the Status property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            ' The name constant must stay equal to the property name, or bound views keep showing
            ' the old value.
            [Set](SurveyStatusPropertyName, _Status, value)
        End Set
    End Property

    ''' <summary>
    ''' The <see cref="description" /> property's name.
    ''' </summary>
    Public Const SurveyDescriptionPropertyName As String = "description"

    Private _description As String
    ''' <summary>
    ''' Sets and gets the description property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    Public Property description As String
        Get
            Return _description
        End Get
        Set(value As String)
            ' This constant matches the lowercase property name; renaming one without the other
            ' breaks the notification.
            [Set](SurveyDescriptionPropertyName, _description, value)
        End Set
    End Property

    ''' <summary>
    ''' The <see cref="Released" /> property's name.
    ''' </summary>
    Public Const SurveyReleasedPropertyName As String = "Released"

    Private _Released As Boolean
    ''' <summary>
    ''' Sets and gets the Released property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    Public Property Released As Boolean
        Get
            Return _Released
        End Get
        Set(value As Boolean)
            ' Released, Sent, Closed and inprogress are independent flags, all False by default;
            ' nothing here stops several being True at once.
            [Set](SurveyReleasedPropertyName, _Released, value)
        End Set
    End Property

    ''' <summary>
    ''' The <see cref="Sent" /> property's name.
    ''' </summary>
    Public Const SurveySentPropertyName As String = "Sent"

    Private _Sent As Boolean
    ''' <summary>
    ''' Sets and gets the Sent property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    Public Property Sent As Boolean
        Get
            Return _Sent
        End Get
        Set(value As Boolean)
            [Set](SurveySentPropertyName, _Sent, value)
        End Set
    End Property

    ''' <summary>
    ''' The <see cref="Closed" /> property's name.
    ''' </summary>
    Public Const SurveyclosedPropertyName As String = "Closed"

    Private _closed As Boolean
    ''' <summary>
    ''' Sets and gets the Closed property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    Public Property Closed As Boolean
        Get
            Return _closed
        End Get
        Set(value As Boolean)
            [Set](SurveyclosedPropertyName, _closed, value)
        End Set
    End Property

    ''' <summary>
    ''' The <see cref="inprogress" /> property's name.
    ''' </summary>
    Public Const SurveyinprogressPropertyName As String = "inprogress"

    Private _inprogress As Boolean
    ''' <summary>
    ''' Sets and gets the inprogress property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    Public Property inprogress As Boolean
        Get
            Return _inprogress
        End Get
        Set(value As Boolean)
            [Set](SurveyinprogressPropertyName, _inprogress, value)
        End Set
    End Property

    ''' <summary>
    ''' The <see cref="orderseq" /> property's name.
    ''' </summary>
    Public Const SurveyorderseqPropertyName As String = "orderseq"

    ''' <summary>
    ''' Defaults to 0 until set, so unset models share the same sort position.
    ''' </summary>
    Private _orderseq As Integer
    ''' <summary>
    ''' Sets and gets the orderseq property.
    ''' Changes to that property's value raise the PropertyChanged event. 
    ''' </summary>
    Public Property orderseq As Integer
        Get
            Return _orderseq
        End Get
        Set(value As Integer)
            [Set](SurveyorderseqPropertyName, _orderseq, value)
        End Set
    End Property

    ''' <summary>
    ''' Make sure that instead of the classname a nicely formatted value is 
    ''' returned.
    ''' </summary>
    ''' <returns>A string representing Status</returns>
    Public Overrides Function ToString() As String
        ' Until Status is assigned this returns Nothing, not the class name.
        Return Status
    End Function

End Class
