' Stand-in for the CustomControls library, which can't be had here: ColoredBar shows the parts
' given to Update side by side, each as wide as its share of the total Amount, in its Backbrush
' and with its TooltipTitle as tooltip. Clicking a part raises Click with the part's index in the
' list and its Name.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace CustomControls

    Public Class ColoredBar
        Inherits UserControl

        Public Class ColorPart
            Public Property Name As String
            Public Property TooltipTitle As String
            Public Property Amount As Double
            Public Property Backbrush As Brush
        End Class

        Public Event Click(pPosition As Integer, pName As String)

        Public Sub Update(parts As List(Of ColorPart))
            Dim bar As New Grid()
            For i As Integer = 0 To parts.Count - 1
                Dim part As ColorPart = parts(i)
                Dim position As Integer = i
                bar.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(part.Amount, GridUnitType.Star)})
                Dim segment As New Border With {.Background = part.Backbrush, .ToolTip = part.TooltipTitle}
                Grid.SetColumn(segment, i)
                AddHandler segment.MouseLeftButtonUp, Sub() RaiseEvent Click(position, part.Name)
                bar.Children.Add(segment)
            Next
            Content = bar
        End Sub

    End Class

End Namespace
