''' <summary>
''' A searchable drop-down: typing filters the ItemSrc list by name into a data grid inside an
''' expander, and picking a row puts its name in the header and search box, then collapses the
''' expander. ItemSrc must be set before loading or typing, since both read it.
''' </summary>
Class mycombobox
    Private lst As List(Of FileName)
    Private searchTxtBox As New TextBox
    Public Property ItemSrc As List(Of FileName)
        Get
            Return lst
        End Get
        Set(value As List(Of FileName))
            lst = value
        End Set
    End Property

    Private Sub txt1_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
        Dim mydatasrc As New List(Of FileName)
        Dim myitem As FileName
        searchTxtBox = sender
        For Each myitem In lst
            ' Case-sensitive substring match; empty text keeps every item.
            If myitem.Name.Contains(searchTxtBox.Text) Then
                mydatasrc.Add(myitem)
            End If
        Next
        dataGrid1.ItemsSource = mydatasrc
        expander1.IsExpanded = True
    End Sub

    Private Sub dataGrid1_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If dataGrid1.SelectedItem IsNot Nothing Then
            expander1.Header = CType(dataGrid1.SelectedItem, FileName).Name
            Dim bdr As TextBox = expander1.HeaderTemplate.LoadContent
            ' Setting the text raises TextChanged, which refilters and reopens the expander, so
            ' collapsing must come after it.
            searchTxtBox.Text = CType(dataGrid1.SelectedItem, FileName).Name
            Me.UpdateLayout()
            expander1.IsExpanded = False
        End If
    End Sub

    Private Sub UserControl_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        dataGrid1.ItemsSource = lst
        dataGrid1.RowStyle = Me.FindResource("DataGridDemoRowStyleOdd")
    End Sub

    Private Sub txt1_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Captures the text box early so a selection made before any typing can still write into
        ' it.
        searchTxtBox = sender
    End Sub

    Private Sub expander1_Expanded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles expander1.Expanded
    End Sub

End Class
