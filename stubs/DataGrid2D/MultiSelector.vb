' Stand-in for the DataGrid2D library, which can't be had here: EnableRectangularSelection is an
' attached property that is only stored. WPF's own DataGrid already selects rectangular blocks of
' cells when its SelectionUnit is Cell.
Imports System.Windows

Namespace DataGrid2DTools

    Public NotInheritable Class MultiSelector

        Private Sub New()
        End Sub

        Public Shared ReadOnly EnableRectangularSelectionProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("EnableRectangularSelection", GetType(Boolean), GetType(MultiSelector), New PropertyMetadata(False))

        Public Shared Function GetEnableRectangularSelection(element As DependencyObject) As Boolean
            Return CBool(element.GetValue(EnableRectangularSelectionProperty))
        End Function

        Public Shared Sub SetEnableRectangularSelection(element As DependencyObject, value As Boolean)
            element.SetValue(EnableRectangularSelectionProperty, value)
        End Sub

    End Class

End Namespace
