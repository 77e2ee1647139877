' Stand-in for the WPFToolkit library, which can't be had here: the containers that the grid
' makes are WPF's own, subclassed so that the program's casts and styles for the toolkit types
' work. Themes/Generic.xaml gives the row and header presenter templates that hold them.
Imports System.Windows

Namespace Microsoft.Windows.Controls

    Public Class DataGridRow
        Inherits System.Windows.Controls.DataGridRow

        Shared Sub New()
            DefaultStyleKeyProperty.OverrideMetadata(GetType(DataGridRow), New FrameworkPropertyMetadata(GetType(DataGridRow)))
        End Sub
    End Class

    Public Class DataGridCell
        Inherits System.Windows.Controls.DataGridCell
    End Class

    Public Class DataGridColumnHeader
        Inherits System.Windows.Controls.Primitives.DataGridColumnHeader

        ' Only stored: the program's header styles set it next to ContentTemplate, which is what
        ' shows the header.
        Public Shared ReadOnly HeaderTemplateProperty As DependencyProperty =
            DependencyProperty.Register("HeaderTemplate", GetType(DataTemplate), GetType(DataGridColumnHeader))

        Public Property HeaderTemplate As DataTemplate
            Get
                Return CType(GetValue(HeaderTemplateProperty), DataTemplate)
            End Get
            Set(value As DataTemplate)
                SetValue(HeaderTemplateProperty, value)
            End Set
        End Property
    End Class

End Namespace

Namespace Microsoft.Windows.Controls.Primitives

    ''' <summary>Sits in a row's template and makes the row's cells.</summary>
    Public Class DataGridCellsPresenter
        Inherits System.Windows.Controls.Primitives.DataGridCellsPresenter

        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New Microsoft.Windows.Controls.DataGridCell()
        End Function
    End Class

    ''' <summary>Sits in the grid's template and makes the column headers.</summary>
    Public Class DataGridColumnHeadersPresenter
        Inherits System.Windows.Controls.Primitives.DataGridColumnHeadersPresenter

        Shared Sub New()
            DefaultStyleKeyProperty.OverrideMetadata(GetType(DataGridColumnHeadersPresenter), New FrameworkPropertyMetadata(GetType(DataGridColumnHeadersPresenter)))
        End Sub

        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New Microsoft.Windows.Controls.DataGridColumnHeader()
        End Function
    End Class

End Namespace
