''' <summary>
''' Holds a language code and its display text; the one-argument constructor uses the code
''' uppercased as the text, so "de" gives code "de" and text "DE", while the two-argument
''' constructor takes both as given.
''' </summary>
Class Qlanguage
    Private _code As String
    Private _country_Text As String


    Public Sub New(cd As Object, descr As Object)

        Me._code = cd
        Me._country_Text = descr
    End Sub
    Public Sub New(cd As Object)

        _code = cd
        _country_Text = cd.ToString.ToUpper
    End Sub

    Public Property code As String
        Get
            Return _code
        End Get
        Set(value As String)
            _code = value
        End Set
    End Property
    Public Property country_Text As String
        Get
            Return _country_Text
        End Get
        Set(value As String)
            _country_Text = value
        End Set
    End Property
End Class
