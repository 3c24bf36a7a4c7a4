' Lets the user map each distinct tax found on Meadow orders to a QB sales tax item, and saves
' that mapping into the current entity's settings. LoadSettings must run first: it keeps the
' settings tree, builds the grid's text and combo columns, then fills rows from the saved cross
' reference. Refresh pulls orders over a date window and appends a row for each tax key not yet in
' the grid. Update validates the grid and writes it back sorted before closing. The initializing
' flag is raised whenever code adds rows, so the RowEnter handler leaves those rows alone.
Imports Intuit.Ipp.Data
Imports MeadowAPIHelper

Public Class TaxItemMap

#Region "Class Level Declarations"
    ''' <summary>
    ''' Set by LoadSettings. Its qbSalesTaxItemList feeds the combo column, and its
    ''' currentEntity.TaxItemXref is read at load and replaced on Update.
    ''' </summary>
    Private parentAppSettings As AppSettingsTree
    Private meadowTaxItemXRefList As List(Of AppClassHelper.MeadowXref)
    ''' <summary>
    ''' Column positions found by name in SetupTaxItemMapXrefGrid. Every cell access goes through
    ''' these two indexes, so they must be set before any row is added or read.
    ''' </summary>
    Private meadowTaxItemIdx As Integer
    Private qbTaxItemIdx As Integer
    ''' <summary>
    ''' True while code adds or fills rows, so dgvTaxItemMap_RowEnter skips its default value.
    ''' </summary>
    Private initializing As Boolean
#End Region

    Friend Sub LoadSettings(appSettings As AppSettingsTree)
        parentAppSettings = appSettings

        lblStatus.Text = ""
        ' Default number of days to run in machine local time
        txtDaysForward.Text = 30
        ' Gives a window ending today. With 30 days, now minus 1 day minus 29 days is 30 days
        ' back, and the time part is dropped.
        dtStartDate.Value = DateTime.Now.AddDays(-1).AddDays(-(CInt(txtDaysForward.Text) - 1)).Date

        ' Setup must come before LoadCurrentItems, because it creates the columns, column indexes
        ' and combo data source that loading uses.
        SetupTaxItemMapXrefGrid()

        LoadCurrentItems()

    End Sub

#Region "Event Controls"
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        WaitCursor()

        Dim taxItemList As New List(Of String)
        lblStatus.Text = "Refreshing Taxes List"
        lblStatus.Refresh()
        Try
            ' The window runs from the start date to the start date plus the day count. With the
            ' defaults, that is 30 days ago through today.
            Dim OrderList = AppMethodHelper.MeadowAPI.GetOrders(dtStartDate.Value.Date, dtStartDate.Value.AddDays(CInt(txtDaysForward.Text)).Date, 0, AppMethodHelper.adjustLocalTime)
            Dim newItem As String = ""

            For Each order As MeadowAPIHelper.MeadowAPI.Orders.Order In OrderList
                For Each item As MeadowAPIHelper.MeadowAPI.Orders.Tax In order.taxes
                    ' Each tax becomes one key made of its fields joined by hyphens. For example,
                    ' description State, rate 6 and included False give "State-6-<type>-False".
                    newItem = item.description & "-" & item.rate & "-" & item.type & "-" & item.included.ToString
                    ' Exact, case-sensitive match, so keys that differ only in case both stay in
                    ' the list at this point.
                    Dim existingItem As String = taxItemList.Find(Function(x) x = newItem)
                    If existingItem Is Nothing Then taxItemList.Add(newItem)
                Next

            Next

            taxItemList.Sort(Function(x, y) x.ToUpper.CompareTo(y.ToUpper))
        Catch ex As Exception
            Dim exceptionString As String = ""
            If ex.InnerException IsNot Nothing Then
                exceptionString = ex.Message & vbLf & vbLf & ex.InnerException.Message & vbLf & vbLf & ex.StackTrace
            Else
                exceptionString = "Exception Error: " & ex.Message & vbLf & vbLf & ex.StackTrace
            End If
            MessageBox.Show(exceptionString, "Exception Error",
                            MessageBoxButtons.OK)
            ' After a failure the list is emptied, so the grid is left unchanged.
            taxItemList = New List(Of String)
        Finally
            NormalCursor()
        End Try

        ' delete blanks in list
        For taxItem As Integer = taxItemList.Count - 1 To 0 Step -1
            If String.IsNullOrEmpty(taxItemList(taxItem)) Then
                taxItemList.RemoveAt(taxItem)
            End If
        Next

        ' Add any taxes that aren't in the tax grid yet
        If taxItemList.Count > 0 Then
            Dim exists As Boolean = False
            For Each item As String In taxItemList
                exists = False
                ' look for existing tax in grid
                For Each row As DataGridViewRow In dgvTaxItemMap.Rows
                    If Not row.IsNewRow Then
                        ' Compares trimmed, case-insensitive text against rows already in the
                        ' grid, including rows added earlier in this loop. Of "gst-..." and
                        ' "GST-...", only the first to arrive gets a row, and existing mappings
                        ' are never overwritten.
                        If row.Cells(meadowTaxItemIdx).Value.ToString.ToUpper.Trim = item.ToUpper.Trim Then
                            exists = True
                        End If
                    End If
                Next
                If Not exists Then
                    initializing = True
                    Dim rowIdx As Integer = dgvTaxItemMap.Rows.Add
                    dgvTaxItemMap.Rows(rowIdx).Cells(meadowTaxItemIdx).Value = item
                    ' "" is the Id of the <Not Selected> placeholder, so new rows start unmapped.
                    dgvTaxItemMap.Rows(rowIdx).Cells(qbTaxItemIdx).Value = ""
                    initializing = False
                End If
            Next
        End If
        lblStatus.Text = ""
        lblStatus.Refresh()
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        If ValidateGrid() Then
            Dim taxItemView As New List(Of AppClassHelper.MeadowXref)
            For Each row As DataGridViewRow In dgvTaxItemMap.Rows
                If Not row.IsNewRow Then
                    Dim taxXref As New AppClassHelper.MeadowXref
                    ' Null cells would fail here; ValidateGrid runs first and rejects blank Meadow
                    ' values.
                    taxXref.MeadowValue = row.Cells(meadowTaxItemIdx).Value.ToString.Trim
                    taxXref.QBListID = row.Cells(qbTaxItemIdx).Value.ToString
                    taxItemView.Add(taxXref)
                End If
            Next
            ' Saved order is case-insensitive by Meadow value, so LoadCurrentItems shows rows in
            ' that order next time.
            If taxItemView.Count > 1 Then taxItemView.Sort(Function(x, y) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper))

            ' Replaces the whole list, so rows the user deleted from the grid drop out of the
            ' settings.
            parentAppSettings.currentEntity.TaxItemXref = taxItemView
            Me.Close()

        End If
    End Sub


    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub TaxItemMap_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub

#End Region

#Region "Local Methods"

    ''' <summary>
    ''' Change the mouse and interface to indicate a process is executing
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub WaitCursor()
        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        ' DoEvents lets the cursor change paint before the blocking GetOrders call in Refresh.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Change the mouse and interface to indicate a process is completed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub NormalCursor()
        Me.UseWaitCursor = False
        Me.Cursor = Cursors.Default
        Application.DoEvents()
    End Sub
    Private Sub SetupTaxItemMapXrefGrid()
        Dim noMatchItem As Intuit.Ipp.Data.Item = New Intuit.Ipp.Data.Item
        noMatchItem.Id = ""
        noMatchItem.FullyQualifiedName = "<Not Selected>"
        ' add a blank for no selection default
        If parentAppSettings.qbSalesTaxItemList.Count = 1 Then
        ElseIf parentAppSettings.qbSalesTaxItemList.Count > 0 AndAlso parentAppSettings.qbSalesTaxItemList(0).FullyQualifiedName = noMatchItem.FullyQualifiedName Then
        Else
            ' Sorts and inserts into the shared settings list itself, so the change lasts beyond
            ' this form.
            parentAppSettings.qbSalesTaxItemList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
            parentAppSettings.qbSalesTaxItemList.Insert(0, noMatchItem)
        End If

        meadowTaxItemXRefList = New List(Of AppClassHelper.MeadowXref)
        ' Rows come only from the saved mapping and from Refresh, but users may delete them.
        dgvTaxItemMap.AllowUserToAddRows = False
        dgvTaxItemMap.AllowUserToDeleteRows = True

        ' Setup Tax Grid
        CommonMethod.InsertGridTextColumn(dgvTaxItemMap, 0, "Meadow Tax",
                                       "MeadowTax", True, True, 200, "Cell", "", True, "")
        CommonMethod.InsertGridComboBoxColumn(dgvTaxItemMap, 1, "QB Tax Item",
                                   "QBTaxItem", False, True, 30, "Fill", "", False)

        meadowTaxItemIdx = dgvTaxItemMap.Columns.IndexOf(dgvTaxItemMap.Columns("Meadow Tax"))
        qbTaxItemIdx = dgvTaxItemMap.Columns.IndexOf(dgvTaxItemMap.Columns("QB Tax Item"))


        ' With Id as ValueMember, each combo cell's Value is an item Id string, not the item.
        ' Update stores that string as QBListID, and ValidateGrid treats "" as unmapped.
        CType(dgvTaxItemMap.Columns(qbTaxItemIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
        CType(dgvTaxItemMap.Columns(qbTaxItemIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
        CType(dgvTaxItemMap.Columns(qbTaxItemIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbSalesTaxItemList

        initializing = True
        If meadowTaxItemXRefList IsNot Nothing AndAlso meadowTaxItemXRefList.Count > 0 Then
            For Each taxItem As AppClassHelper.MeadowXref In meadowTaxItemXRefList
                Dim rowIdx As Integer = dgvTaxItemMap.Rows.Add
                dgvTaxItemMap.Rows(rowIdx).Cells(meadowTaxItemIdx).Value = taxItem.MeadowValue
                If String.IsNullOrEmpty(taxItem.QBListID) Then ' Take the first one in the list 
                    dgvTaxItemMap.Rows(rowIdx).Cells(qbTaxItemIdx).Value = noMatchItem.Id
                Else
                    Dim itemfound = parentAppSettings.qbSalesTaxItemList.Where(Function(x) x.Id = taxItem.QBListID)
                    If itemfound.Count = 1 Then
                        dgvTaxItemMap.Rows(rowIdx).Cells(qbTaxItemIdx).Value = itemfound.Single.Id
                    Else
                        dgvTaxItemMap.Rows(rowIdx).Cells(qbTaxItemIdx).Value = noMatchItem.Id
                    End If
                End If
            Next
        Else
            ' set the first row to no selection
            If dgvTaxItemMap.Rows.Count > 0 Then
                dgvTaxItemMap.Rows(0).Cells(qbTaxItemIdx).Value = noMatchItem.Id
            End If
        End If
        initializing = False

        ' The handler is attached at setup, after the columns exist, and sets up each combo editor
        ' as it opens.
        AddHandler Me.dgvTaxItemMap.EditingControlShowing, New DataGridViewEditingControlShowingEventHandler(AddressOf Me.dgvTaxItemMap_EditingControlShowing)
        dgvTaxItemMap.ClearSelection()
    End Sub

    Private Sub dgvTaxItemMap_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs)

        ' Set ComboboxPopup with tooltip
        If TypeOf e.Control Is ComboBox Then

            Dim cb As ComboBox = TryCast(e.Control, ComboBox)
            If cb IsNot Nothing Then
                e.CellStyle.Font = New Font(Control.DefaultFont, FontStyle.Regular)
            End If

            ' Owner-draw mode makes Cb_DrawItem paint every list entry, which is what lets it show
            ' a tooltip for the highlighted one.
            cb.DrawMode = DrawMode.OwnerDrawFixed
            ' The grid reuses its editing combo, so the handlers of an earlier edit are removed first.
            RemoveHandler cb.DrawItem, AddressOf Cb_DrawItem
            RemoveHandler cb.DropDownClosed, AddressOf Cb_DropDownClosed
            AddHandler cb.DrawItem, New System.Windows.Forms.DrawItemEventHandler(AddressOf Cb_DrawItem)
            AddHandler cb.DropDownClosed, New System.EventHandler(AddressOf Cb_DropDownClosed)

        End If
    End Sub

    Private Sub Cb_DrawItem(sender As Object, e As DrawItemEventArgs)
        ' Index is -1 when there is no item to draw, such as an empty edit area.
        If e.Index >= 0 Then
            ' Cast the sender to a combobox type
            Dim combo As ComboBox = TryCast(sender, ComboBox)

            ' GetItemText honours DisplayMember, so the drawn text is the FullyQualifiedName of
            ' the item.
            Dim item As Object = combo.Items(e.Index)
            Dim text As String = combo.GetItemText(item)

            Dim listitemname As String = ""

            ' Use name because current Intuit.Ipp.Data.Item is defined as not visible by .NET interop
            If item.GetType.UnderlyingSystemType.Name = "Item" Then
                ' A late-bound member access on an Object variable, resolved at run time.
                listitemname = item.FullyQualifiedName
            Else
                listitemname = "List Type not defined"
            End If

            e.DrawBackground()

            Using br As Brush = New SolidBrush(e.ForeColor)
                e.Graphics.DrawString(text, e.Font, br, e.Bounds)
            End Using

            ' While the list is open, the focused entry's full name shows for 2000 ms, so names
            ' cut off by the column width can still be read.
            If (e.State And DrawItemState.Focus) = DrawItemState.Focus _
            AndAlso combo.DroppedDown Then
                ToolTip1.Show(listitemname, combo, 2000)
            End If

            e.DrawFocusRectangle()

        End If

    End Sub

    Private Sub Cb_DropDownClosed(sender As Object, e As EventArgs)
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        ' Hides any tooltip left over from drawing once the list closes.
        ToolTip1.Hide(cb)
    End Sub

    Private Sub LoadCurrentItems()

        If parentAppSettings.currentEntity.TaxItemXref.Count > 0 Then
            Dim rowIdx As Integer
            initializing = True
            For Each taxItem As AppClassHelper.MeadowXref In parentAppSettings.currentEntity.TaxItemXref
                ' One row per saved mapping, in saved order, written while initializing is True.
                rowIdx = dgvTaxItemMap.Rows.Add
                dgvTaxItemMap.Rows(rowIdx).Cells(meadowTaxItemIdx).Value = taxItem.MeadowValue
                ' The saved Id goes into the cell as is. If it is not in the combo list, the grid
                ' raises DataError, and dgvTaxItemMap_DataError resets the cell to the
                ' placeholder.
                dgvTaxItemMap.Rows(rowIdx).Cells(qbTaxItemIdx).Value = taxItem.QBListID
            Next
            initializing = False
        End If
    End Sub

    Private Sub dgvTaxItemMap_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvTaxItemMap.RowEnter
        If initializing Then
        Else
            ' On a new row, ensure a value is set for the tax item
            If dgvTaxItemMap.Rows(e.RowIndex).IsNewRow Then dgvTaxItemMap.Rows(e.RowIndex).Cells(qbTaxItemIdx).Value = ""
        End If
    End Sub

    Private Function ValidateGrid() As Boolean

        Dim isValid As Boolean = True
        Dim allItemsEntered As Boolean = True
        ' Stops at the first blank Meadow value or duplicate. Unmapped rows only set
        ' allItemsEntered, so checking continues past them.
        For row = 0 To dgvTaxItemMap.Rows.Count - 1
            Dim gridRow = dgvTaxItemMap.Rows(row)
            If Not gridRow.IsNewRow Then
                ' FormattedValue with trim and upper case gives the comparison key. For example, "
                ' gst" and "GST" count as the same tax.
                Dim tax As String = gridRow.Cells(meadowTaxItemIdx).FormattedValue.ToString.Trim.ToUpper
                Dim qbItemId As String = ""

                If gridRow.Cells(qbTaxItemIdx).Value IsNot Nothing Then
                    qbItemId = gridRow.Cells(qbTaxItemIdx).Value.ToString.Trim.ToUpper
                End If

                ' Meadow Tax is required
                If String.IsNullOrEmpty(tax) Or String.IsNullOrEmpty(qbItemId) Then
                    If String.IsNullOrEmpty(tax) Then
                        MessageBox.Show("The Meadow Tax Item cannot be blank")
                        ' Puts the cursor into the faulty cell in edit mode so the user can
                        ' correct it at once.
                        dgvTaxItemMap.CurrentCell = dgvTaxItemMap.Rows(row).Cells(meadowTaxItemIdx)
                        dgvTaxItemMap.BeginEdit(True)
                        isValid = False
                        Exit For
                    Else
                        ' An unmapped row is only noted; the checks below still run for it and
                        ' the rows after it.
                        allItemsEntered = False
                    End If
                End If

                ' tax must be unique 
                Dim idx As Integer = 0
                ' Checks the current row against every other row by position. If rows 0 and 2 both
                ' hold GST, the check on row 0 finds row 2 first, so focus lands on row 0 while
                ' the message names row 2's text.
                For Each testRow As DataGridViewRow In dgvTaxItemMap.Rows
                    If Not testRow.IsNewRow And Not idx = row Then
                        If testRow.Cells(meadowTaxItemIdx).FormattedValue.ToString.Trim.ToUpper = tax Then
                            MessageBox.Show("The Meadow Tax '" & testRow.Cells(meadowTaxItemIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")
                            isValid = False
                            dgvTaxItemMap.CurrentCell = dgvTaxItemMap.Rows(row).Cells(meadowTaxItemIdx)
                            dgvTaxItemMap.BeginEdit(True)
                            Exit For
                        End If
                    End If
                    idx += 1
                Next

                If Not isValid Then Exit For
            End If
        Next

        ' Asked only once all rows pass the other checks. Answering No keeps the form open, and
        ' Yes lets unmapped rows be saved with a blank QBListID.
        If isValid And Not allItemsEntered Then
            Dim result As DialogResult = MessageBox.Show("Not all items have a QB Tax Item Selected" & vbLf & vbLf & "Are all entries correct?", "Entry Warning",
 MessageBoxButtons.YesNo,
 MessageBoxIcon.Warning)

            If result = DialogResult.No Then isValid = False


        End If


        Return isValid
    End Function

    Private Sub dgvTaxItemMap_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvTaxItemMap.DataError
        ' Any value the grid cannot show or commit, such as a stale item Id, becomes "", which
        ' selects the placeholder.
        dgvTaxItemMap.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
    End Sub
#End Region

    Private Sub txtDaysForward_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtDaysForward.Validating
        Dim result As Integer = 0

        ' Empty text passes without a message. Non-integer text and values below 1 cancel, which
        ' keeps focus in the box.
        If Not String.IsNullOrEmpty(txtDaysForward.Text.Trim) Then
            If Integer.TryParse(txtDaysForward.Text.Trim, result) Then
                If result < 1 Then
                    MessageBox.Show("The Days Back greater than 0",
                    "Invalid Value", MessageBoxButtons.OK)
                    e.Cancel = True
                End If
            Else
                MessageBox.Show("The Meadow ID must be an integer",
                    "Invalid Value", MessageBoxButtons.OK)
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub txtDaysForward_Validated(sender As Object, e As EventArgs) Handles txtDaysForward.Validated
        If Not String.IsNullOrEmpty(txtDaysForward.Text.Trim) Then
            ' Runs only after validation passes, and rewrites the text in canonical form. For
            ' example, " 007" becomes "7".
            txtDaysForward.Text = CInt(txtDaysForward.Text).ToString
        End If

    End Sub
End Class
