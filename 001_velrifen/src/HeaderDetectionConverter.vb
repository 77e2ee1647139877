' Maps a DataGrid template column to a Visibility: a MaxWidth of exactly 501 gives Visible and any
' other width gives Collapsed, so that width value works as a flag.
Imports System.Globalization
Imports System.Windows.Data

Public Class HeaderDetectionConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The bound value must be a DataGridTemplateColumn, or CType throws.
        Dim col As Microsoft.Windows.Controls.DataGridTemplateColumn = CType(value, Microsoft.Windows.Controls.DataGridTemplateColumn)

        If col.MaxWidth = 501 Then
            Return Windows.Visibility.Visible
        Else
            Return Windows.Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

    End Function


End Class
