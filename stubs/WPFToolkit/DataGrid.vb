' Stand-in for the WPFToolkit library, which can't be had here: its DataGrid is WPF 4's own
' DataGrid, subclassed so that the rows, cells and column headers it makes are this library's
' types (see Themes/Generic.xaml) and so that its edit events carry this library's argument types.
Imports System.Windows
Imports System.Windows.Markup

<Assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)>
<Assembly: XmlnsDefinition("http://schemas.microsoft.com/wpf/2008/toolkit", "Microsoft.Windows.Controls")>

Namespace Microsoft.Windows.Controls

    Public Class DataGrid
        Inherits System.Windows.Controls.DataGrid

        Shared Sub New()
            DefaultStyleKeyProperty.OverrideMetadata(GetType(DataGrid), New FrameworkPropertyMetadata(GetType(DataGrid)))
        End Sub

        ''' <summary>
        ''' Only these two events carry this library's argument types; RowEditEnding stays WPF's
        ''' event with WPF's arguments, unlike the toolkit, whose RowEditEnding passes its own
        ''' DataGridRowEditEndingEventArgs.
        ''' </summary>
        Public Shadows Event BeginningEdit As EventHandler(Of DataGridBeginningEditEventArgs)
        Public Shadows Event CellEditEnding As EventHandler(Of DataGridCellEditEndingEventArgs)

        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New DataGridRow()
        End Function

        Protected Overrides Sub OnBeginningEdit(e As System.Windows.Controls.DataGridBeginningEditEventArgs)
            Dim args As New DataGridBeginningEditEventArgs(e)
            RaiseEvent BeginningEdit(Me, args)
            e.Cancel = args.Cancel
            MyBase.OnBeginningEdit(e)
        End Sub

        Protected Overrides Sub OnCellEditEnding(e As System.Windows.Controls.DataGridCellEditEndingEventArgs)
            Dim args As New DataGridCellEditEndingEventArgs(e)
            RaiseEvent CellEditEnding(Me, args)
            e.Cancel = args.Cancel
            MyBase.OnCellEditEnding(e)
        End Sub

    End Class

    Public Class DataGridBeginningEditEventArgs
        Inherits System.Windows.Controls.DataGridBeginningEditEventArgs

        Friend Sub New(e As System.Windows.Controls.DataGridBeginningEditEventArgs)
            MyBase.New(e.Column, e.Row, e.EditingEventArgs)
            Cancel = e.Cancel
        End Sub
    End Class

    Public Class DataGridCellEditEndingEventArgs
        Inherits System.Windows.Controls.DataGridCellEditEndingEventArgs

        Friend Sub New(e As System.Windows.Controls.DataGridCellEditEndingEventArgs)
            MyBase.New(e.Column, e.Row, e.EditingElement, e.EditAction)
            Cancel = e.Cancel
        End Sub
    End Class

    Public Class DataGridRowEditEndingEventArgs
        Inherits System.Windows.Controls.DataGridRowEditEndingEventArgs

        Friend Sub New(e As System.Windows.Controls.DataGridRowEditEndingEventArgs)
            MyBase.New(e.Row, e.EditAction)
            Cancel = e.Cancel
        End Sub
    End Class

End Namespace
