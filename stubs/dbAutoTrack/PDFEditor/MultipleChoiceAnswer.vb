' Plain stand-in for the dbAutoTrack PDF library: one entry of a choice cell.
Namespace dbAutoTrack.PDFEditor.Graphics.Elements.Table

    ''' <summary>An entry's text and whether its box or button starts checked.</summary>
    Public NotInheritable Class MultipleChoiceAnswer
        Private ReadOnly _answer As String
        Friend ReadOnly IsChecked As Boolean

        Public Sub New(answer As String, isChecked As Boolean)
            _answer = answer
            Me.IsChecked = isChecked
        End Sub

        ''' <summary>The entry's text.</summary>
        Public ReadOnly Property Answer As String
            Get
                Return _answer
            End Get
        End Property
    End Class

End Namespace
