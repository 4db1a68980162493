' Stand-in for ComponentOne's C1FlexGrid, which no package registry here serves: only the members that
' Form1 uses, handed on to Windows Forms' DataGridView. Row 0 and column 0 are the fixed header row and
' column, so grid index i is DataGridView index i - 1.
Namespace Global.C1.Win.C1FlexGrid

    Public Enum AllowDraggingEnum
        None
    End Enum

    Public Enum SelectionModeEnum
        ListBox = DataGridViewSelectionMode.FullRowSelect
    End Enum

    Public Enum TextAlignEnum
        CenterCenter = DataGridViewContentAlignment.MiddleCenter
    End Enum

    Public Enum VisualStyle
        Office2010Blue
    End Enum

    Namespace Util.BaseControls
        Public Enum BorderStyleEnum
            FixedSingle = System.Windows.Forms.BorderStyle.FixedSingle
        End Enum
    End Namespace

    ''' <summary>
    ''' The real C1FlexGrid's RowColEventArgs also has a Cancel property that lets a BeforeEdit
    ''' handler stop the edit; this stub has only Row and Col, so a handler can never cancel.
    ''' </summary>
    Public Class RowColEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer

        Public Sub New(row As Integer, col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    Public Class CellStyle
        Public Property DataMap As IDictionary
    End Class

    Public Class CellStyleCollection
        Inherits Dictionary(Of String, CellStyle)
        Public ReadOnly Property Normal As CellStyle = Add("Normal")

        Public Overloads Function Add(name As String) As CellStyle
            Dim style As New CellStyle()
            Add(name, style)
            Return style
        End Function

        Public Function Contains(name As String) As Boolean
            Return ContainsKey(name)
        End Function
    End Class

    Public Class RowCollection
        Private ReadOnly grid As DataGridView

        Friend Sub New(grid As DataGridView)
            Me.grid = grid
        End Sub

        Public Property Count As Integer
            Get
                Return grid.RowCount + 1
            End Get
            Set(value As Integer)
                grid.RowCount = value - 1
            End Set
        End Property

        Public WriteOnly Property DefaultSize As Integer
            Set(value As Integer)
                grid.RowTemplate.Height = value
            End Set
        End Property

        Public Sub RemoveRange(index As Integer, count As Integer)
            For i As Integer = 1 To count
                grid.Rows.RemoveAt(index - 1)
            Next
        End Sub
    End Class

    Public Class Column
        Private ReadOnly column As DataGridViewColumn

        Friend Sub New(column As DataGridViewColumn)
            Me.column = column
        End Sub

        ' Width 0 hides the column.
        Public WriteOnly Property Width As Integer
            Set(value As Integer)
                column.Visible = value > 0
                If value > 0 Then column.Width = value
            End Set
        End Property

        Public WriteOnly Property Caption As String
            Set(value As String)
                column.HeaderText = value
            End Set
        End Property

        Public WriteOnly Property Style As CellStyle
            Set(value As CellStyle)
                column.Tag = value
            End Set
        End Property

        Public WriteOnly Property Format As String
            Set(value As String)
                column.DefaultCellStyle.Format = value
            End Set
        End Property

        Public WriteOnly Property TextAlign As TextAlignEnum
            Set(value As TextAlignEnum)
                column.DefaultCellStyle.Alignment = value
            End Set
        End Property

        Public WriteOnly Property TextAlignFixed As TextAlignEnum
            Set(value As TextAlignEnum)
                column.HeaderCell.Style.Alignment = value
            End Set
        End Property
    End Class

    ' A cell that shows and edits its value through the DataMap of its own style, else of its column's;
    ' Normal, the root style, defines every element, so as a cell's style it shows no map.
    Friend Class MapCell
        Inherits DataGridViewTextBoxCell

        Private ReadOnly Property Map As IDictionary
            Get
                Return DirectCast(DataGridView, C1FlexGrid).DataMap(RowIndex, ColumnIndex)
            End Get
        End Property

        Public Overrides ReadOnly Property EditType As Type
            Get
                Return If(Map Is Nothing, MyBase.EditType, GetType(DataGridViewComboBoxEditingControl))
            End Get
        End Property

        ' A key with Ctrl is a command (Ctrl+C), not the start of an edit.
        Public Overrides Function KeyEntersEditMode(e As KeyEventArgs) As Boolean
            Return Not e.Control AndAlso MyBase.KeyEntersEditMode(e)
        End Function

        Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, style As DataGridViewCellStyle)
            If Map Is Nothing Then
                MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, style)
                Return
            End If
            Dim box As ComboBox = DataGridView.EditingControl
            box.DropDownStyle = ComboBoxStyle.DropDownList
            box.Items.Clear()
            For Each text As Object In Map.Values
                box.Items.Add(text)
            Next
            box.SelectedItem = initialFormattedValue
        End Sub

        Public Overrides Function ParseFormattedValue(formattedValue As Object, style As DataGridViewCellStyle, formattedValueTypeConverter As ComponentModel.TypeConverter, valueTypeConverter As ComponentModel.TypeConverter) As Object
            If Map IsNot Nothing Then
                For Each entry As DictionaryEntry In Map
                    If Equals(entry.Value, formattedValue) Then Return entry.Key
                Next
            End If
            Return MyBase.ParseFormattedValue(formattedValue, style, formattedValueTypeConverter, valueTypeConverter)
        End Function
    End Class

    Public Class C1FlexGrid
        Inherits DataGridView

        Public Event BeforeEdit(sender As Object, e As RowColEventArgs)
        Public Event LeaveCell(sender As Object, e As EventArgs)
        Public Shadows ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Styles As New CellStyleCollection()
        Public Property AllowFiltering As Boolean
        Public Property AutoClipboard As Boolean
        ' The maker's layout and look, kept as given.
        Public Property AutoResize As Boolean
        ''' <summary>
        ''' Setting AutoResize, ColumnInfo, StyleInfo or VisualStyle here only stores the value and
        ''' nothing in the stub reads it back, whereas the real grid applies ColumnInfo and
        ''' StyleInfo to its column layout and styles.
        ''' </summary>
        Public Property ColumnInfo As String
        Public Property StyleInfo As String
        Public Property VisualStyle As VisualStyle

        Public Sub New()
            Rows = New RowCollection(Me)
            AutoGenerateColumns = False
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
        End Sub

        Public WriteOnly Property AllowDragging As AllowDraggingEnum
            Set(value As AllowDraggingEnum)
                AllowUserToOrderColumns = value <> AllowDraggingEnum.None
            End Set
        End Property

        Public Shadows WriteOnly Property BorderStyle As Util.BaseControls.BorderStyleEnum
            Set(value As Util.BaseControls.BorderStyleEnum)
                MyBase.BorderStyle = value
            End Set
        End Property

        Public Shadows WriteOnly Property SelectionMode As SelectionModeEnum
            Set(value As SelectionModeEnum)
                MyBase.SelectionMode = value
            End Set
        End Property

        ' A DataTable shows one column per DataColumn, in its order.
        Public Shadows Property DataSource As Object
            Get
                Return MyBase.DataSource
            End Get
            Set(value As Object)
                MyBase.DataSource = Nothing
                Columns.Clear()
                If value IsNot Nothing Then
                    For Each source As DataColumn In CType(value, DataTable).Columns
                        Columns.Add(New DataGridViewColumn(New MapCell()) With {.DataPropertyName = source.ColumnName, .HeaderText = source.ColumnName, .ValueType = source.DataType})
                    Next
                End If
                MyBase.DataSource = value
            End Set
        End Property

        Public ReadOnly Property Cols(index As Integer) As Column
            Get
                Return New Column(Columns(index - 1))
            End Get
        End Property

        ''' <summary>
        ''' Row 0 or column 0 gives index -1 here and throws ArgumentOutOfRangeException, whereas
        ''' the real grid returns the fixed header cell's content there.
        ''' </summary>
        Default Public Shadows ReadOnly Property Item(row As Integer, col As Integer) As Object
            Get
                Return MyBase.Rows(row - 1).Cells(col - 1).Value
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return CurrentCellAddress.Y + 1
            End Get
        End Property

        Public ReadOnly Property Col As Integer
            Get
                Return CurrentCellAddress.X + 1
            End Get
        End Property

        Public Sub SetCellStyle(row As Integer, col As Integer, style As CellStyle)
            MyBase.Rows(row - 1).Cells(col - 1).Tag = style
            InvalidateCell(col - 1, row - 1)
        End Sub

        Friend Function DataMap(row As Integer, col As Integer) As IDictionary
            For Each style As CellStyle In {MyBase.Rows(row).Cells(col).Tag, Columns(col).Tag}
                If style IsNot Nothing AndAlso (style.DataMap IsNot Nothing OrElse style Is Styles.Normal) Then Return style.DataMap
            Next
            Return Nothing
        End Function

        Public Overrides Function BeginEdit(selectAll As Boolean) As Boolean
            If CurrentCell IsNot Nothing Then RaiseEvent BeforeEdit(Me, New RowColEventArgs(Row, Col))
            Return MyBase.BeginEdit(selectAll)
        End Function

        Protected Overrides Sub OnCellLeave(e As DataGridViewCellEventArgs)
            RaiseEvent LeaveCell(Me, EventArgs.Empty)
            MyBase.OnCellLeave(e)
        End Sub

        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            Dim map As IDictionary = If(e.RowIndex < 0, Nothing, DataMap(e.RowIndex, e.ColumnIndex))
            If map IsNot Nothing AndAlso e.Value IsNot Nothing AndAlso map.Contains(e.Value) Then
                e.Value = map(e.Value)
                e.FormattingApplied = True
            End If
            MyBase.OnCellFormatting(e)
        End Sub

        ' With AutoClipboard, Ctrl+C copies the shown cells of the selected rows.
        Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
            If Not AutoClipboard OrElse e.KeyData <> (Keys.Control Or Keys.C) OrElse SelectedRows.Count = 0 Then Return MyBase.ProcessDataGridViewKey(e)
            Clipboard.SetText(String.Join(vbCrLf, From shown As DataGridViewRow In SelectedRows Order By shown.Index
                Select String.Join(vbTab, From cell As DataGridViewCell In shown.Cells Where cell.Visible Select cell.FormattedValue)))
            Return True
        End Function

        ' With AllowFiltering, a right click on a column header offers that column's shown values.
        Protected Overrides Sub OnColumnHeaderMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            If Not AllowFiltering OrElse e.Button <> MouseButtons.Right OrElse DataSource Is Nothing Then Return
            Dim view As DataView = CType(DataSource, DataTable).DefaultView
            Dim name As String = Columns(e.ColumnIndex).DataPropertyName
            Dim menu As New ContextMenuStrip()
            menu.Items.Add("(Alle)", Nothing, Sub() view.RowFilter = "")
            For Each shown As DataGridViewRow In MyBase.Rows
                Dim cell As DataGridViewCell = shown.Cells(e.ColumnIndex)
                Dim filter As String = If(IsDBNull(cell.Value), $"[{name}] IS NULL",
                    $"[{name}] = '{Convert.ToString(cell.Value, view.Table.Locale).Replace("'", "''")}'")
                If Not menu.Items.ContainsKey(filter) Then menu.Items.Add(CStr(cell.FormattedValue), Nothing, Sub() view.RowFilter = filter).Name = filter
            Next
            menu.Show(Cursor.Position)
        End Sub
    End Class
End Namespace
