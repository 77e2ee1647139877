' Stand-in for the WPFToolkit library, which can't be had here: value types and enums that convert
' to WPF's own (the enum values are WPF's, so they compare and convert as numbers).
Namespace Microsoft.Windows.Controls

    Public Structure DataGridCellInfo
        Private ReadOnly _info As System.Windows.Controls.DataGridCellInfo

        Private Sub New(info As System.Windows.Controls.DataGridCellInfo)
            _info = info
        End Sub

        Public Shared Widening Operator CType(info As System.Windows.Controls.DataGridCellInfo) As DataGridCellInfo
            Return New DataGridCellInfo(info)
        End Operator

        Public ReadOnly Property IsValid As Boolean
            Get
                Return _info.IsValid
            End Get
        End Property

        Public ReadOnly Property Column As System.Windows.Controls.DataGridColumn
            Get
                Return _info.Column
            End Get
        End Property

        Public ReadOnly Property Item As Object
            Get
                Return _info.Item
            End Get
        End Property
    End Structure

    Public Structure DataGridLength
        Private ReadOnly _length As System.Windows.Controls.DataGridLength

        Public Sub New(value As Double, type As DataGridLengthUnitType)
            _length = New System.Windows.Controls.DataGridLength(value, CType(type, System.Windows.Controls.DataGridLengthUnitType))
        End Sub

        Public Shared Widening Operator CType(length As DataGridLength) As System.Windows.Controls.DataGridLength
            Return length._length
        End Operator
    End Structure

    ''' <summary>
    ''' Only Pixel here; the toolkit also has Auto, SizeToCells, SizeToHeader and Star.
    ''' </summary>
    Public Enum DataGridLengthUnitType
        Pixel = System.Windows.Controls.DataGridLengthUnitType.Pixel
    End Enum

    ''' <summary>
    ''' Only FullRow here; the toolkit also has Cell and CellOrRowHeader.
    ''' </summary>
    Public Enum DataGridSelectionUnit
        FullRow = System.Windows.Controls.DataGridSelectionUnit.FullRow
    End Enum

    ''' <summary>
    ''' The toolkit also has Visible.
    ''' </summary>
    Public Enum DataGridRowDetailsVisibilityMode
        Collapsed = System.Windows.Controls.DataGridRowDetailsVisibilityMode.Collapsed
        VisibleWhenSelected = System.Windows.Controls.DataGridRowDetailsVisibilityMode.VisibleWhenSelected
    End Enum

End Namespace
