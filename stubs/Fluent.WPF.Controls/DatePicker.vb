' Stand-in for the Fluent.WPF.Controls library, which can't be had here: its DatePicker is WPF's
' own, with a Date property (two-way by default) kept in step with SelectedDate.
Imports System.Windows

Namespace Fluent.System.Controls

    Public Class DatePicker
        Inherits Global.System.Windows.Controls.DatePicker

        Public Shared ReadOnly DateProperty As DependencyProperty =
            DependencyProperty.Register("Date", GetType(DateTime), GetType(DatePicker),
                New FrameworkPropertyMetadata(DateTime.MinValue, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnDateChanged))

        Public Property [Date] As DateTime
            Get
                Return CType(GetValue(DateProperty), DateTime)
            End Get
            Set(value As DateTime)
                SetValue(DateProperty, value)
            End Set
        End Property

        Private Shared Sub OnDateChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            CType(d, DatePicker).SelectedDate = CType(e.NewValue, DateTime)
        End Sub

        Protected Overrides Sub OnSelectedDateChanged(e As Global.System.Windows.Controls.SelectionChangedEventArgs)
            MyBase.OnSelectedDateChanged(e)
            If SelectedDate.HasValue Then [Date] = SelectedDate.Value
        End Sub

    End Class

End Namespace
