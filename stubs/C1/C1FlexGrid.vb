' Stand-in for ComponentOne's C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, a grid over a
' DataGridView with only the members that the engine's main window uses.
' As in the classic grid, row 0 is the fixed header row, so grid row r is the DataGridView's row
' r - 1 and Rows counts the header; columns are the DataGridView's own. A column whose DataType is
' Boolean shows check boxes and one whose DataType is an Image shows pictures. The grid is read-only
' to the user: a click only moves the cursor (Row, Col) and raises Click; the form decides what it
' changes. Properties of looks that the DataGridView has no use for only hold their value.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid

    Public Enum CheckEnum
        Checked = 1
        Unchecked = 2
    End Enum

    ''' <summary>
    ''' What Clear removes. UserData is the data kept with each cell (the cell's Tag).
    ''' </summary>
    Public Enum ClearFlags
        UserData = 4
    End Enum

    Public Enum ColumnPickerSearchMode
        Contains
    End Enum

    Public Enum FocusRectEnum
        None
    End Enum

    Public Enum VisualStyle
        Office2007Blue = 2
    End Enum

    Public Class ColumnPickerInfo
        Public Property SearchMode As ColumnPickerSearchMode
        Public Property ShowColumnMenuItem As Boolean = True
        Public Property ShowToolButton As Boolean = True
    End Class

    ''' <summary>
    ''' One column of the grid, by position.
    ''' </summary>
    Public Class Column
        Private m_grid As Classic.C1FlexGridClassic
        Private m_index As Integer

        Friend Sub New(ByVal grid As Classic.C1FlexGridClassic, ByVal index As Integer)
            m_grid = grid
            m_index = index
        End Sub

        Public Property Name As String
            Get
                Return m_grid.GridColumn(m_index).Name
            End Get
            Set(value As String)
                m_grid.GridColumn(m_index).Name = value
            End Set
        End Property

        ''' <summary>
        ''' The text in the header row.
        ''' </summary>
        Public Property Caption As String
            Get
                Return m_grid.GridColumn(m_index).HeaderText
            End Get
            Set(value As String)
                m_grid.GridColumn(m_index).HeaderText = value
            End Set
        End Property

        Public Property DataType As Type
            Get
                Return m_grid.GetColumnDataType(m_index)
            End Get
            Set(value As Type)
                m_grid.SetColumnDataType(m_index, value)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_grid.GridColumn(m_index).Width
            End Get
            Set(value As Integer)
                m_grid.SetColumnWidth(m_index, value)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_grid.GridColumn(m_index).Visible
            End Get
            Set(value As Boolean)
                m_grid.GridColumn(m_index).Visible = value
                m_grid.ApplyExtendLastCol()
            End Set
        End Property
    End Class

    Public Class ColumnCollection
        Private m_grid As Classic.C1FlexGridClassic

        Friend Sub New(ByVal grid As Classic.C1FlexGridClassic)
            m_grid = grid
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                If index < 0 OrElse index >= m_grid.Cols Then
                    Throw New ArgumentOutOfRangeException("index")
                End If
                Return New Column(m_grid, index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_grid.Cols
            End Get
        End Property
    End Class

End Namespace

Namespace C1.Win.C1FlexGrid.Classic

    Public Enum AllowUserResizeSettings
        flexResizeNone = 0
    End Enum

    Public Enum ExplorerBarSettings
        flexExSortShow = 3
    End Enum

    Public Enum GridStyleSettings
        flexGridNone = 0
    End Enum

    Public Enum SelModeSettings
        flexSelectionByRow = 1
    End Enum

    Public Enum PictureAlignmentSettings
        flexPicAlignCenterCenter = 4
    End Enum

    ''' <summary>
    ''' A picture cell that shows nothing, not the missing-picture mark, when it has no picture.
    ''' </summary>
    Friend Class PictureCell
        Inherits DataGridViewImageCell

        Private Shared ReadOnly m_noPicture As New Bitmap(1, 1)

        Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle,
                                                       ByVal valueTypeConverter As TypeConverter, ByVal formattedValueTypeConverter As TypeConverter,
                                                       ByVal context As DataGridViewDataErrorContexts) As Object
            If value Is Nothing Then
                Return m_noPicture
            End If
            Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
        End Function
    End Class

    Public Class C1FlexGridClassic
        Inherits DataGridView

        Private Const m_fixedRows As Integer = 1
        Private Const m_defaultColumnWidth As Integer = 100

        Private m_row As Integer = m_fixedRows
        Private m_col As Integer
        Private m_rowSel As Integer = m_fixedRows
        Private m_inCellChange As Boolean
        Private m_settingCell As Boolean
        Private m_dataTypes As New Dictionary(Of DataGridViewColumn, Type)
        Private m_extendLastCol As Boolean
        Private m_extending As Boolean
        Private m_columnInfo As String = ""
        Private m_styleInfo As String = ""
        Private m_columnPickerInfo As New ColumnPickerInfo
        Private m_allowUserResizing As AllowUserResizeSettings
        Private m_gridLines As GridStyleSettings
        Private m_selectionMode As SelModeSettings

        ''' <summary>
        ''' Raised when the selected row (Row or RowSel) changes, by code or by the user.
        ''' </summary>
        Public Event SelChange As EventHandler

        Public Sub New()
            MyBase.New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToOrderColumns = False
            Me.ReadOnly = True
            MultiSelect = False
            RowHeadersVisible = False
            EditMode = DataGridViewEditMode.EditProgrammatically
            EnableHeadersVisualStyles = False
        End Sub

#Region "Layout"

        ''' <summary>
        ''' The number of rows, the header row included.
        ''' </summary>
        Public Shadows Property Rows As Integer
            Get
                Return MyBase.Rows.Count + m_fixedRows
            End Get
            Set(value As Integer)
                Dim dataRows As Integer = Math.Max(0, value - m_fixedRows)
                If dataRows > 0 AndAlso MyBase.Columns.Count = 0 Then
                    Cols = 1
                End If
                MyBase.RowCount = dataRows
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return MyBase.Columns.Count
            End Get
            Set(value As Integer)
                If value < 0 Then
                    Throw New ArgumentOutOfRangeException("value")
                End If
                While MyBase.Columns.Count < value
                    MyBase.Columns.Add(NewGridColumn(GetType(String)))
                End While
                While MyBase.Columns.Count > value
                    m_dataTypes.Remove(MyBase.Columns(MyBase.Columns.Count - 1))
                    MyBase.Columns.RemoveAt(MyBase.Columns.Count - 1)
                End While
                ApplyExtendLastCol()
            End Set
        End Property

        Public ReadOnly Property ColumnCollection As C1.Win.C1FlexGrid.ColumnCollection
            Get
                Return New C1.Win.C1FlexGrid.ColumnCollection(Me)
            End Get
        End Property

        ''' <summary>
        ''' The last visible column takes the width left over.
        ''' </summary>
        Public Property ExtendLastCol As Boolean
            Get
                Return m_extendLastCol
            End Get
            Set(value As Boolean)
                m_extendLastCol = value
                ApplyExtendLastCol()
            End Set
        End Property

        ''' <summary>
        ''' The column layout as the designer writes it: "count,...,Columns:" then, for each column,
        ''' "index{Key:value;...}" separated by tabs. Width, Name, Caption and Visible are applied.
        ''' </summary>
        Public Property ColumnInfo As String
            Get
                Return m_columnInfo
            End Get
            Set(value As String)
                m_columnInfo = If(value, "")
                ApplyColumnInfo(m_columnInfo)
            End Set
        End Property

        ''' <summary>
        ''' The styles as the designer writes them: "Name{Key:value;...}" separated by tabs. Font,
        ''' BackColor and ForeColor of the Normal style (cells) and the Fixed style (header) are
        ''' applied.
        ''' </summary>
        Public Property StyleInfo As String
            Get
                Return m_styleInfo
            End Get
            Set(value As String)
                m_styleInfo = If(value, "")
                ApplyStyleInfo(m_styleInfo)
            End Set
        End Property

        Public Sub AutoSizeRows()
            MyBase.AutoResizeRows(DataGridViewAutoSizeRowsMode.AllCells)
        End Sub

#End Region

#Region "Cursor and selection"

        ''' <summary>
        ''' The cursor's row; 0 is the header row.
        ''' </summary>
        Public Property Row As Integer
            Get
                Return m_row
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Rows Then
                    Throw New ArgumentOutOfRangeException("value", "Row " & value & " is not in the grid.")
                End If
                Dim changed As Boolean = (value <> m_row) OrElse (value <> m_rowSel)
                m_row = value
                m_rowSel = value
                SyncCurrentCell()
                If changed Then
                    RaiseEvent SelChange(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The cursor's column.
        ''' </summary>
        Public Property Col As Integer
            Get
                Return m_col
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Cols Then
                    Throw New ArgumentOutOfRangeException("value", "Column " & value & " is not in the grid.")
                End If
                m_col = value
                SyncCurrentCell()
            End Set
        End Property

        ''' <summary>
        ''' The other end of the selected rows, Row being the first.
        ''' </summary>
        Public Property RowSel As Integer
            Get
                Return m_rowSel
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Rows Then
                    Throw New ArgumentOutOfRangeException("value", "Row " & value & " is not in the grid.")
                End If
                Dim changed As Boolean = (value <> m_rowSel)
                m_rowSel = value
                SyncCurrentCell()
                If changed Then
                    RaiseEvent SelChange(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public Shadows Property SelectionMode As SelModeSettings
            Get
                Return m_selectionMode
            End Get
            Set(value As SelModeSettings)
                m_selectionMode = value
                ' Only row selection reaches the DataGridView in this stub, and any other setting
                ' leaves the DataGridView's mode as it was. C1FlexGrid applies each of its
                ' selection modes, such as free cell-range or by-column selection.
                If value = SelModeSettings.flexSelectionByRow Then
                    MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shows Row and RowSel in the DataGridView: its current cell and selected rows.
        ''' </summary>
        Private Sub SyncCurrentCell()
            If m_inCellChange Then
                ' The DataGridView does not take a new current cell while it reports one; this runs
                ' again once it has finished.
                If IsHandleCreated Then
                    BeginInvoke(New MethodInvoker(AddressOf SyncCurrentCell))
                End If
                Exit Sub
            End If
            m_settingCell = True
            Try
                Dim dataRow As Integer = m_row - m_fixedRows
                If dataRow >= 0 AndAlso dataRow < MyBase.Rows.Count Then
                    Dim column As Integer = VisibleColumnFor(m_col)
                    If column >= 0 Then
                        MyBase.CurrentCell = MyBase.Rows(dataRow).Cells(column)
                    End If
                    MyBase.ClearSelection()
                    Dim lastRow As Integer = Math.Min(Math.Max(m_rowSel - m_fixedRows, 0), MyBase.Rows.Count - 1)
                    For r As Integer = Math.Min(dataRow, lastRow) To Math.Max(dataRow, lastRow)
                        MyBase.Rows(r).Selected = True
                    Next
                Else
                    MyBase.CurrentCell = Nothing
                    MyBase.ClearSelection()
                End If
            Finally
                m_settingCell = False
            End Try
        End Sub

        ''' <summary>
        ''' The column itself when it is shown, else the first column shown; -1 when none is.
        ''' </summary>
        Private Function VisibleColumnFor(ByVal column As Integer) As Integer
            If column >= 0 AndAlso column < MyBase.Columns.Count AndAlso MyBase.Columns(column).Visible Then
                Return column
            End If
            For c As Integer = 0 To MyBase.Columns.Count - 1
                If MyBase.Columns(c).Visible Then
                    Return c
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' A cell made current by the user moves the cursor there.
        ''' </summary>
        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If m_settingCell OrElse MyBase.CurrentCell Is Nothing Then
                Exit Sub
            End If
            m_inCellChange = True
            Try
                Dim newRow As Integer = MyBase.CurrentCell.RowIndex + m_fixedRows
                m_col = MyBase.CurrentCell.ColumnIndex
                If newRow <> m_row OrElse newRow <> m_rowSel Then
                    m_row = newRow
                    m_rowSel = newRow
                    RaiseEvent SelChange(Me, EventArgs.Empty)
                End If
            Finally
                m_inCellChange = False
            End Try
        End Sub

#End Region

#Region "Cells"

        ''' <summary>
        ''' The text of a cell; row 0 is the header row.
        ''' </summary>
        Public Property TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            Get
                If row < m_fixedRows Then
                    Return GridColumn(col).HeaderText
                End If
                Return DisplayText(DataCell(row, col).Value)
            End Get
            Set(value As String)
                If row < m_fixedRows Then
                    GridColumn(col).HeaderText = value
                Else
                    DataCell(row, col).Value = ToColumnType(value, GetColumnDataType(col))
                End If
            End Set
        End Property

        ''' <summary>
        ''' The text of the cursor's cell.
        ''' </summary>
        <Browsable(False)>
        Public Overrides Property Text As String
            Get
                If m_row < 0 OrElse m_row >= Rows OrElse m_col < 0 OrElse m_col >= Cols Then
                    Return ""
                End If
                Return TextMatrix(m_row, m_col)
            End Get
            Set(value As String)
                TextMatrix(m_row, m_col) = value
            End Set
        End Property

        ''' <summary>
        ''' The text a cell shows.
        ''' </summary>
        Public Function GetDataDisplay(ByVal row As Integer, ByVal col As Integer) As String
            Return TextMatrix(row, col)
        End Function

        ''' <summary>
        ''' Gives a cell a check box, checked or not. Its column becomes a check box column.
        ''' </summary>
        Public Sub SetCellCheck(ByVal row As Integer, ByVal col As Integer, ByVal check As C1.Win.C1FlexGrid.CheckEnum)
            ' This stub turns the whole column into check boxes, so every other cell in it shows
            ' one as well. In C1FlexGrid only the given cell gets a check box, and the rest of the
            ' column keeps its text.
            If Not TypeOf GridColumn(col) Is DataGridViewCheckBoxColumn Then
                SetColumnDataType(col, GetType(Boolean))
            End If
            DataCell(row, col).Value = (check = C1.Win.C1FlexGrid.CheckEnum.Checked)
        End Sub

        ''' <summary>
        ''' A cell that was never given a check box reads as Unchecked in this stub. C1FlexGrid
        ''' returns CheckEnum.None for such a cell, and this enum has no None member.
        ''' </summary>
        Public Function GetCellCheck(ByVal row As Integer, ByVal col As Integer) As C1.Win.C1FlexGrid.CheckEnum
            Dim value As Object = DataCell(row, col).Value
            If value IsNot Nothing AndAlso TypeOf value Is Boolean AndAlso CBool(value) Then
                Return C1.Win.C1FlexGrid.CheckEnum.Checked
            End If
            Return C1.Win.C1FlexGrid.CheckEnum.Unchecked
        End Function

        ''' <summary>
        ''' The picture of the cursor's cell. Its column becomes a picture column.
        ''' </summary>
        Public Property CellPicture As Image
            Get
                Return TryCast(DataCell(m_row, m_col).Value, Image)
            End Get
            Set(value As Image)
                ' Here the whole column becomes a picture column, and its cells lose their text
                ' because ToCellValue keeps only Image values. C1FlexGrid shows a cell's picture
                ' beside that cell's text and leaves the other cells of the column alone.
                If Not TypeOf GridColumn(m_col) Is DataGridViewImageColumn Then
                    SetColumnDataType(m_col, GetType(Image))
                End If
                DataCell(m_row, m_col).Value = value
            End Set
        End Property

        ''' <summary>
        ''' Where the cursor's cell places its picture.
        ''' </summary>
        Public Property CellPictureAlignment As PictureAlignmentSettings
            Get
                ' This stub always reads back flexPicAlignCenterCenter, whatever was set, and the
                ' setter ignores every other value. C1FlexGrid keeps the alignment given to the
                ' cell and returns it.
                Return PictureAlignmentSettings.flexPicAlignCenterCenter
            End Get
            Set(value As PictureAlignmentSettings)
                If value = PictureAlignmentSettings.flexPicAlignCenterCenter Then
                    DataCell(m_row, m_col).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End If
            End Set
        End Property

        ''' <summary>
        ''' Removes what the flags name from every cell.
        ''' </summary>
        Public Sub Clear(ByVal flags As C1.Win.C1FlexGrid.ClearFlags)
            ' Only the UserData flag does anything in this stub. C1FlexGrid also clears cell
            ' contents for its Content flag and cell styles for its Style flag, and this enum
            ' defines neither flag.
            If (flags And C1.Win.C1FlexGrid.ClearFlags.UserData) <> 0 Then
                For Each gridRow As DataGridViewRow In MyBase.Rows
                    For Each cell As DataGridViewCell In gridRow.Cells
                        cell.Tag = Nothing
                    Next
                Next
            End If
        End Sub

        Private Function DataCell(ByVal row As Integer, ByVal col As Integer) As DataGridViewCell
            If row < m_fixedRows OrElse row >= Rows Then
                Throw New ArgumentOutOfRangeException("row", "Row " & row & " is not a data row of the grid.")
            End If
            Return MyBase.Rows(row - m_fixedRows).Cells(GridColumn(col).Index)
        End Function

        Private Shared Function DisplayText(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull OrElse TypeOf value Is Image Then
                Return ""
            End If
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' The text as the column's data type when it reads as one; else the text itself.
        ''' </summary>
        Private Shared Function ToColumnType(ByVal value As String, ByVal dataType As Type) As Object
            If value Is Nothing OrElse dataType Is Nothing OrElse dataType Is GetType(String) Then
                Return value
            End If
            Try
                Return Convert.ChangeType(value, dataType, CultureInfo.CurrentCulture)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return value
            End Try
        End Function

#End Region

#Region "Columns"

        Friend Function GridColumn(ByVal index As Integer) As DataGridViewColumn
            If index < 0 OrElse index >= MyBase.Columns.Count Then
                Throw New ArgumentOutOfRangeException("col", "Column " & index & " is not in the grid.")
            End If
            Return MyBase.Columns(index)
        End Function

        Friend Function GetColumnDataType(ByVal index As Integer) As Type
            Dim dataType As Type = Nothing
            If m_dataTypes.TryGetValue(GridColumn(index), dataType) Then
                Return dataType
            End If
            Return GetType(String)
        End Function

        ''' <summary>
        ''' Sets a column's data type; Boolean makes it a check box column and an Image type a
        ''' picture column, keeping its name, caption, width, visibility and cells.
        ''' </summary>
        Friend Sub SetColumnDataType(ByVal index As Integer, ByVal dataType As Type)
            Dim oldColumn As DataGridViewColumn = GridColumn(index)
            Dim newColumn As DataGridViewColumn = NewGridColumn(dataType)
            If newColumn.GetType() IsNot oldColumn.GetType() Then
                newColumn.Name = oldColumn.Name
                newColumn.HeaderText = oldColumn.HeaderText
                newColumn.Width = oldColumn.Width
                newColumn.Visible = oldColumn.Visible
                Dim values As New List(Of Object)
                Dim tags As New List(Of Object)
                For Each gridRow As DataGridViewRow In MyBase.Rows
                    values.Add(ToCellValue(gridRow.Cells(index).Value, newColumn))
                    tags.Add(gridRow.Cells(index).Tag)
                Next
                m_settingCell = True
                Try
                    m_dataTypes.Remove(oldColumn)
                    MyBase.Columns.RemoveAt(index)
                    MyBase.Columns.Insert(index, newColumn)
                    For r As Integer = 0 To MyBase.Rows.Count - 1
                        MyBase.Rows(r).Cells(index).Value = values(r)
                        MyBase.Rows(r).Cells(index).Tag = tags(r)
                    Next
                Finally
                    m_settingCell = False
                End Try
                ApplyExtendLastCol()
                SyncCurrentCell()
            End If
            m_dataTypes(GridColumn(index)) = dataType
        End Sub

        Private Shared Function ToCellValue(ByVal value As Object, ByVal column As DataGridViewColumn) As Object
            If TypeOf column Is DataGridViewCheckBoxColumn Then
                If TypeOf value Is Boolean Then
                    Return value
                End If
                Dim result As Boolean
                If value IsNot Nothing AndAlso Boolean.TryParse(value.ToString(), result) Then
                    Return result
                End If
                Return False
            ElseIf TypeOf column Is DataGridViewImageColumn Then
                Return TryCast(value, Image)
            End If
            Return value
        End Function

        Private Function NewGridColumn(ByVal dataType As Type) As DataGridViewColumn
            Dim column As DataGridViewColumn
            If dataType Is GetType(Boolean) Then
                column = New DataGridViewCheckBoxColumn
            ElseIf dataType IsNot Nothing AndAlso GetType(Image).IsAssignableFrom(dataType) Then
                Dim imageColumn As New DataGridViewImageColumn
                imageColumn.CellTemplate = New PictureCell
                imageColumn.ImageLayout = DataGridViewImageCellLayout.Normal
                column = imageColumn
            Else
                column = New DataGridViewTextBoxColumn
            End If
            column.MinimumWidth = 2
            column.Width = m_defaultColumnWidth
            column.SortMode = DataGridViewColumnSortMode.NotSortable
            Return column
        End Function

        ''' <summary>
        ''' A width below the smallest the DataGridView allows gives the smallest; -1 the default.
        ''' </summary>
        Friend Sub SetColumnWidth(ByVal index As Integer, ByVal width As Integer)
            Dim column As DataGridViewColumn = GridColumn(index)
            If width < 0 Then
                width = m_defaultColumnWidth
            End If
            column.Width = Math.Max(width, column.MinimumWidth)
        End Sub

        Friend Sub ApplyExtendLastCol()
            If m_extending Then
                Exit Sub
            End If
            Dim lastVisible As Integer = -1
            Dim othersWidth As Integer = 0
            For c As Integer = 0 To MyBase.Columns.Count - 1
                If MyBase.Columns(c).Visible Then
                    If lastVisible >= 0 Then
                        othersWidth += MyBase.Columns(lastVisible).Width
                    End If
                    lastVisible = c
                End If
            Next
            If Not m_extendLastCol OrElse lastVisible < 0 Then
                Exit Sub
            End If
            Dim available As Integer = ClientSize.Width - othersWidth - 2
            If VerticalScrollBar.Visible Then
                available -= VerticalScrollBar.Width
            End If
            m_extending = True
            Try
                MyBase.Columns(lastVisible).Width = Math.Max(available, MyBase.Columns(lastVisible).MinimumWidth)
            Finally
                m_extending = False
            End Try
        End Sub

        Protected Overrides Sub OnClientSizeChanged(ByVal e As EventArgs)
            MyBase.OnClientSizeChanged(e)
            ApplyExtendLastCol()
        End Sub

        Protected Overrides Sub OnColumnWidthChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnWidthChanged(e)
            ApplyExtendLastCol()
        End Sub

        Protected Overrides Sub OnColumnStateChanged(ByVal e As DataGridViewColumnStateChangedEventArgs)
            MyBase.OnColumnStateChanged(e)
            ApplyExtendLastCol()
        End Sub

        Private Sub ApplyColumnInfo(ByVal info As String)
            If info = "" Then
                Exit Sub
            End If
            Dim columnsAt As Integer = info.IndexOf("Columns:", StringComparison.Ordinal)
            Dim header As String = If(columnsAt >= 0, info.Substring(0, columnsAt), info)
            Dim count As Integer
            If Integer.TryParse(header.Split(","c)(0).Trim(), count) AndAlso count > 0 Then
                Cols = count
            End If
            If columnsAt < 0 Then
                Exit Sub
            End If
            For Each entry As String In info.Substring(columnsAt + "Columns:".Length).Split(ControlChars.Tab)
                Dim open As Integer = entry.IndexOf("{"c)
                Dim close As Integer = entry.LastIndexOf("}"c)
                Dim index As Integer
                If open < 0 OrElse close < open OrElse Not Integer.TryParse(entry.Substring(0, open).Trim(), index) Then
                    Continue For
                End If
                If index < 0 OrElse index >= Cols Then
                    Continue For
                End If
                For Each pair As KeyValuePair(Of String, String) In ReadSettings(entry.Substring(open + 1, close - open - 1))
                    Select Case pair.Key
                        Case "Width"
                            Dim width As Integer
                            If Integer.TryParse(pair.Value, width) Then
                                SetColumnWidth(index, width)
                            End If
                        Case "Name"
                            GridColumn(index).Name = pair.Value.Trim(""""c)
                        Case "Caption"
                            GridColumn(index).HeaderText = pair.Value.Trim(""""c)
                        Case "Visible"
                            Dim visible As Boolean
                            If Boolean.TryParse(pair.Value, visible) Then
                                GridColumn(index).Visible = visible
                            End If
                    End Select
                Next
            Next
            ApplyExtendLastCol()
        End Sub

        Private Sub ApplyStyleInfo(ByVal info As String)
            For Each entry As String In info.Split(ControlChars.Tab)
                Dim open As Integer = entry.IndexOf("{"c)
                Dim close As Integer = entry.LastIndexOf("}"c)
                If open < 0 OrElse close < open Then
                    Continue For
                End If
                Dim style As DataGridViewCellStyle
                Select Case entry.Substring(0, open).Trim()
                    Case "Normal"
                        style = DefaultCellStyle
                    Case "Fixed"
                        style = ColumnHeadersDefaultCellStyle
                    Case Else
                        Continue For
                End Select
                For Each pair As KeyValuePair(Of String, String) In ReadSettings(entry.Substring(open + 1, close - open - 1))
                    Select Case pair.Key
                        Case "Font"
                            Dim font As Font = ReadFont(pair.Value)
                            If font IsNot Nothing Then
                                style.Font = font
                            End If
                        Case "BackColor"
                            style.BackColor = ReadColor(pair.Value, style.BackColor)
                        Case "ForeColor"
                            style.ForeColor = ReadColor(pair.Value, style.ForeColor)
                    End Select
                Next
            Next
        End Sub

        ''' <summary>
        ''' "Key:value;Key:value;" as pairs.
        ''' </summary>
        Private Shared Function ReadSettings(ByVal text As String) As List(Of KeyValuePair(Of String, String))
            Dim settings As New List(Of KeyValuePair(Of String, String))
            For Each setting As String In text.Split(";"c)
                Dim colon As Integer = setting.IndexOf(":"c)
                If colon > 0 Then
                    settings.Add(New KeyValuePair(Of String, String)(setting.Substring(0, colon).Trim(), setting.Substring(colon + 1).Trim()))
                End If
            Next
            Return settings
        End Function

        ''' <summary>
        ''' "Family, 8.25pt" as a font; Nothing when it does not read as one.
        ''' </summary>
        Private Shared Function ReadFont(ByVal text As String) As Font
            Dim comma As Integer = text.LastIndexOf(","c)
            If comma <= 0 Then
                Return Nothing
            End If
            Dim sizeText As String = text.Substring(comma + 1).Trim()
            If sizeText.EndsWith("pt", StringComparison.OrdinalIgnoreCase) Then
                sizeText = sizeText.Substring(0, sizeText.Length - 2)
            End If
            Dim size As Single
            If Not Single.TryParse(sizeText, NumberStyles.Float, CultureInfo.InvariantCulture, size) OrElse size <= 0 Then
                Return Nothing
            End If
            Return New Font(text.Substring(0, comma).Trim(), size)
        End Function

        ''' <summary>
        ''' A color by name (known or system color) or as "r, g, b"; the fallback when it does not
        ''' read as one.
        ''' </summary>
        Private Shared Function ReadColor(ByVal text As String, ByVal fallback As Color) As Color
            Dim parts() As String = text.Split(","c)
            If parts.Length = 3 OrElse parts.Length = 4 Then
                Dim values As New List(Of Integer)
                For Each part As String In parts
                    Dim value As Integer
                    If Not Integer.TryParse(part.Trim(), value) Then
                        Return fallback
                    End If
                    values.Add(value)
                Next
                If values.Count = 3 Then
                    Return Color.FromArgb(values(0), values(1), values(2))
                End If
                Return Color.FromArgb(values(0), values(1), values(2), values(3))
            End If
            Dim named As Color = Color.FromName(text.Trim())
            If named.IsKnownColor Then
                Return named
            End If
            Return fallback
        End Function

#End Region

#Region "Looks"

        Public Property AllowUserResizing As AllowUserResizeSettings
            Get
                Return m_allowUserResizing
            End Get
            Set(value As AllowUserResizeSettings)
                m_allowUserResizing = value
                ' In this stub any other setting leaves user resizing as it was rather than
                ' turning it back on. C1FlexGrid lets the user resize columns or rows as the
                ' chosen setting names.
                If value = AllowUserResizeSettings.flexResizeNone Then
                    AllowUserToResizeColumns = False
                    AllowUserToResizeRows = False
                End If
            End Set
        End Property

        ''' <summary>
        ''' The color behind the cells.
        ''' </summary>
        Public Property BackColorBkg As Color
            Get
                Return BackgroundColor
            End Get
            Set(value As Color)
                BackgroundColor = value
            End Set
        End Property

        Public Property GridLines As GridStyleSettings
            Get
                Return m_gridLines
            End Get
            Set(value As GridStyleSettings)
                m_gridLines = value
                ' In this stub other settings do not bring cell borders back once they are off.
                ' C1FlexGrid draws the grid-line style that each setting names.
                If value = GridStyleSettings.flexGridNone Then
                    CellBorderStyle = DataGridViewCellBorderStyle.None
                End If
            End Set
        End Property

        ' The column picker, explorer bar (sorting would move rows away from the modules they
        ' stand for), fixed columns, focus rectangle, outline tree and visual style only hold their
        ' value.
        Public ReadOnly Property ColumnPickerInfo As C1.Win.C1FlexGrid.ColumnPickerInfo
            Get
                Return m_columnPickerInfo
            End Get
        End Property

        Public Property ExplorerBar As ExplorerBarSettings
        Public Property FixedCols As Integer = 1
        Public Property FocusRect As C1.Win.C1FlexGrid.FocusRectEnum
        Public Property GridColorFixed As Color = SystemColors.ControlDark
        Public Property NodeClosedPicture As Image
        Public Property NodeOpenPicture As Image
        Public Property OutlineCol As Integer
        Public Property TreeColor As Color = Color.DarkGray
        Public Property UseCompatibleTextRendering As Boolean
        Public Property VisualStyle As C1.Win.C1FlexGrid.VisualStyle

#End Region

    End Class

End Namespace
