' Stand-in for the WPFToolkit library, which can't be had here: a template column on WPF's own
' DataGridColumn. Cells show CellTemplate, and CellEditingTemplate (or CellTemplate when it is not
' set) while editing, each with the row's item as content.
Imports System.Windows
Imports System.Windows.Data

Namespace Microsoft.Windows.Controls

    Public MustInherit Class DataGridColumn
        Inherits System.Windows.Controls.DataGridColumn
    End Class

    Public Class DataGridTemplateColumn
        Inherits DataGridColumn

        Public Shared ReadOnly CellTemplateProperty As DependencyProperty =
            DependencyProperty.Register("CellTemplate", GetType(DataTemplate), GetType(DataGridTemplateColumn))

        Public Property CellTemplate As DataTemplate
            Get
                Return CType(GetValue(CellTemplateProperty), DataTemplate)
            End Get
            Set(value As DataTemplate)
                SetValue(CellTemplateProperty, value)
            End Set
        End Property

        Public Shared ReadOnly CellEditingTemplateProperty As DependencyProperty =
            DependencyProperty.Register("CellEditingTemplate", GetType(DataTemplate), GetType(DataGridTemplateColumn))

        Public Property CellEditingTemplate As DataTemplate
            Get
                Return CType(GetValue(CellEditingTemplateProperty), DataTemplate)
            End Get
            Set(value As DataTemplate)
                SetValue(CellEditingTemplateProperty, value)
            End Set
        End Property

        Protected Overrides Function GenerateElement(cell As System.Windows.Controls.DataGridCell, dataItem As Object) As FrameworkElement
            Return Present(CellTemplate)
        End Function

        Protected Overrides Function GenerateEditingElement(cell As System.Windows.Controls.DataGridCell, dataItem As Object) As FrameworkElement
            Return Present(If(CellEditingTemplate, CellTemplate))
        End Function

        ''' <summary>
        ''' Unlike the toolkit's template column, which also honours CellTemplateSelector and gives
        ''' no element when no template is set, this always returns a presenter bound to the row's
        ''' item.
        ''' </summary>
        Private Shared Function Present(template As DataTemplate) As FrameworkElement
            Dim presenter As New System.Windows.Controls.ContentPresenter With {.ContentTemplate = template}
            BindingOperations.SetBinding(presenter, System.Windows.Controls.ContentPresenter.ContentProperty, New Binding())
            Return presenter
        End Function

    End Class

End Namespace
