Imports System.IO

''' <summary>
''' Shared helpers: the processing log and the grid column builders used by the settings and map forms.
''' </summary>
Public Module CommonMethod

    ''' <summary>
    ''' Appends a time-stamped line to the named log file; error lines are marked. Logging never throws.
    ''' </summary>
    Public Sub LogEntry(logFileName As String, message As String, isError As Boolean)
        Try
            File.AppendAllText(logFileName, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & If(isError, "  ERROR  ", "  ") & message & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a text column named name at index, bound to dataPropertyName.
    ''' </summary>
    Public Sub InsertGridTextColumn(dgv As DataGridView, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, visible As Boolean, width As Integer, autoSizeMode As String, format As String, sortable As Boolean, nullValue As String)
        Dim column As New DataGridViewTextBoxColumn
        column.DefaultCellStyle.Format = format
        column.DefaultCellStyle.NullValue = nullValue
        column.SortMode = If(sortable, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
        InsertGridColumn(dgv, column, index, name, dataPropertyName, isReadOnly, visible, width, autoSizeMode)
    End Sub

    ''' <summary>
    ''' Inserts a combo box column named name at index, bound to dataPropertyName. Callers set its
    ''' DisplayMember, ValueMember and DataSource.
    ''' </summary>
    Public Sub InsertGridComboBoxColumn(dgv As DataGridView, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, visible As Boolean, width As Integer, autoSizeMode As String, format As String, sortable As Boolean)
        Dim column As New DataGridViewComboBoxColumn
        column.DefaultCellStyle.Format = format
        column.SortMode = If(sortable, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
        InsertGridColumn(dgv, column, index, name, dataPropertyName, isReadOnly, visible, width, autoSizeMode)
    End Sub

    Private Sub InsertGridColumn(dgv As DataGridView, column As DataGridViewColumn, index As Integer, name As String, dataPropertyName As String, isReadOnly As Boolean, visible As Boolean, width As Integer, autoSizeMode As String)
        column.Name = name
        column.HeaderText = name
        column.DataPropertyName = dataPropertyName
        column.ReadOnly = isReadOnly
        column.Visible = visible
        column.MinimumWidth = Math.Max(width, 2)
        column.Width = Math.Max(width, 2)
        ' "Fill" shares the free width; "Cell" sizes the column to its contents.
        column.AutoSizeMode = If(autoSizeMode = "Fill", DataGridViewAutoSizeColumnMode.Fill,
            If(autoSizeMode = "Cell", DataGridViewAutoSizeColumnMode.AllCells, DataGridViewAutoSizeColumnMode.NotSet))
        dgv.Columns.Insert(index, column)
    End Sub

End Module
