' Stand-in for Visual WebGUI's grid (Gizmox.WebGUI.Forms.DataGridView and its columns, rows,
' styles and events), on the Windows Forms grid. The grid's rows are made from a Visual WebGUI
' row template, so they are Visual WebGUI rows; its paging members are kept as set, and the
' desktop grid scrolls instead.
Namespace Gizmox.WebGUI.Forms

    Public Class DataGridView
        Inherits System.Windows.Forms.DataGridView
        Public Property CustomTemplate As String = ""
        Public Property AllowDrag As Boolean
        Public Property UseInternalPaging As Boolean
        Public Property ItemsPerPage As Integer = 20
        Public Property CurrentPage As Integer = 1

        Public Shadows Event CellClick(sender As Object, e As DataGridViewCellEventArgs)

        Public Sub New()
            RowTemplate = New DataGridViewRow()
            ' Visual WebGUI's grid holds no row for new entries in Rows: the last row is the last added.
            AllowUserToAddRows = False
        End Sub

        Public Overloads Sub Update(redraw As Boolean)
            Update()
        End Sub

        Protected Overrides Sub OnCellClick(e As System.Windows.Forms.DataGridViewCellEventArgs)
            MyBase.OnCellClick(e)
            RaiseEvent CellClick(Me, New DataGridViewCellEventArgs(e.ColumnIndex, e.RowIndex))
        End Sub
    End Class

    Public Class DataGridViewRow
        Inherits System.Windows.Forms.DataGridViewRow

        ''' <summary>Each row made from the template has a style of its own (Mono's copy would share the template's).</summary>
        Public Overrides Function Clone() As Object
            Dim row = CType(MyBase.Clone(), DataGridViewRow)
            row.DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle(DefaultCellStyle)
            Return row
        End Function
    End Class

    Public Class DataGridViewColumn
        Inherits System.Windows.Forms.DataGridViewColumn

        Public Sub New()
        End Sub

        Public Sub New(cellTemplate As System.Windows.Forms.DataGridViewCell)
            MyBase.New(cellTemplate)
        End Sub
    End Class

    Public Class DataGridViewTextBoxColumn
        Inherits DataGridViewColumn
        Public Sub New()
            MyBase.New(New System.Windows.Forms.DataGridViewTextBoxCell())
        End Sub
    End Class

    Public Class DataGridViewImageColumn
        Inherits DataGridViewColumn
        Public Sub New()
            MyBase.New(New CelulaDeImagem())
        End Sub
    End Class

    ''' <summary>An image cell that holds no value shows the image the column's style gives for none, as Windows Forms does (Mono's shows nothing).</summary>
    Friend Class CelulaDeImagem
        Inherits System.Windows.Forms.DataGridViewImageCell

        Protected Overrides Function GetFormattedValue(value As Object, rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, valueTypeConverter As System.ComponentModel.TypeConverter, formattedValueTypeConverter As System.ComponentModel.TypeConverter, context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
            If value Is Nothing AndAlso OwningColumn IsNot Nothing AndAlso TypeOf OwningColumn.DefaultCellStyle.NullValue Is Image Then Return OwningColumn.DefaultCellStyle.NullValue
            Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
        End Function
    End Class

    Public Class DataGridViewCheckBoxColumn
        Inherits DataGridViewColumn
        Public Sub New()
            MyBase.New(New System.Windows.Forms.DataGridViewCheckBoxCell())
        End Sub
    End Class

    Public Class DataGridViewCellStyle
        Inherits System.Windows.Forms.DataGridViewCellStyle
    End Class

    Public Class DataGridViewCellEventArgs
        Inherits System.Windows.Forms.DataGridViewCellEventArgs
        Public Sub New(columnIndex As Integer, rowIndex As Integer)
            MyBase.New(columnIndex, rowIndex)
        End Sub
    End Class

    Public Enum DataGridViewContentAlignment
        NotSet = 0
        MiddleLeft = 16
        MiddleCenter = 32
        MiddleRight = 64
    End Enum

    Public Enum DataGridViewColumnHeadersHeightSizeMode
        EnableResizing = 0
        AutoSize = 2
    End Enum

    Public Enum DataGridViewAutoSizeColumnMode
        NotSet = 0
        None = 1
        AllCells = 6
        Fill = 16
    End Enum

    Public Enum DataGridViewAutoSizeRowsMode
        None = 0
        AllCells = 7
    End Enum

    Public Enum DataGridViewTriState
        NotSet = 0
        [True] = 1
        [False] = 2
    End Enum

    Public Enum DataGridViewSelectionMode
        FullRowSelect = 1
    End Enum

    Public Enum DataGridViewColumnSortMode
        NotSortable = 0
        Automatic = 1
    End Enum

End Namespace
