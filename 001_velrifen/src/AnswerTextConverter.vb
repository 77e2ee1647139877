Imports System.Windows.Data
Imports System.Globalization

''' <summary>
''' Maps an answer status word to a WPF color name, matched case-insensitively; any status not
''' listed gets the default "White", as "request" does.
''' </summary>
Public Class AnswerTextConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim v As String = value.ToString()

        Dim result As String = "White"

        ' Lowercasing first lets "Passed", "PASSED" and "passed" all give "GreenYellow".
        Select Case v.ToLower()
            Case "open"
                result = "Yellow"
            Case "nr"
                result = "Gray"
            Case "request"
                result = "White"
            Case "passed"
                result = "GreenYellow"
            Case "failed"
                result = "Red"
        End Select

        Return result

    End Function

    ''' <summary>
    ''' Only one-way binding is supported: a color is never turned back into a status, so this
    ''' yields Nothing.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
