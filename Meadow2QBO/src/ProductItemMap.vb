' Edits, for the current entity, a table that links each Meadow product type to a QuickBooks item,
' an inventory asset account, and either one cost of goods sold account or separate adult and
' medical ones. LoadSettings must run first. It builds the grid columns, binds each combo column
' to a list in the shared settings, records the column indexes the other methods use, and then
' fills rows from the entity's stored cross references. Refresh adds any product type the Meadow
' API reports that the grid lacks. Update validates every row before replacing the entity's list
' and closing. Programmatic row adds raise the initializing flag so RowEnter leaves those rows
' alone, and the DataError handler resets any cell holding an id missing from its combo list to
' the placeholder.
Imports Intuit.Ipp.Data
Imports API = MeadowAPIHelper
Imports AppClassHelper

Public Class ProductItemMap
    Private parentAppSettings As AppSettingsTree
    Private meadowProductXRefList As List(Of ProductXref)
    ''' <summary>
    ''' Column positions are looked up by name once the columns exist. Every cell access in this
    ''' form goes through these fields, so they are only valid after SetupProductMapXrefGrid has
    ''' run.
    ''' </summary>
    Private meadowProductIdx As Integer
    Private qbItemIdx As Integer
    Private qbInventoryAssetIdx As Integer
    Private qbCostOfGoodsSoldIdx As Integer
    Private qbCOGSAdultIdx As Integer
    Private qbCOGSMedicalIdx As Integer
    ''' <summary>
    ''' True while code adds or fills rows, so RowEnter does not overwrite the values being written.
    ''' </summary>
    Private initializing As Boolean

    ''' <summary>
    ''' Entry point from the owner. Setup must come before LoadCurrentItems, because the latter
    ''' writes through the column index fields and needs the combo data sources in place to show the
    ''' stored ids.
    ''' </summary>
    Friend Sub LoadSettings(ByVal appSettings As AppSettingsTree)

        lblStatus.Text = ""
        parentAppSettings = appSettings
        Call SetupProductMapXrefGrid()
        Call LoadCurrentItems()

    End Sub

    ''' <summary>
    ''' Saves only when every row passes ValidateGrid; otherwise the form stays open with the
    ''' offending cell in edit mode. The entity's list is replaced as a whole, so rows deleted in
    ''' the grid disappear from the settings.
    ''' </summary>
    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click

        If ValidateGrid() Then
            Dim sNewXref As New List(Of ProductXref)
            For Each dRow As DataGridViewRow In dgvProductMap.Rows
                If Not dRow.IsNewRow Then
                    Dim mpXref As New ProductXref
                    ' Combo cell values are the selected object's Id (the ValueMember), so the
                    ' ListID fields receive ids, and a placeholder selection stores the
                    ' placeholder's Id.
                    mpXref.MeadowValue = dRow.Cells(meadowProductIdx).Value.ToString.Trim
                    mpXref.QBItemListID = dRow.Cells(qbItemIdx).Value.ToString
                    mpXref.QBInventoryAssetListID = dRow.Cells(qbInventoryAssetIdx).Value.ToString
                    mpXref.QBCostOfGoodsSoldListID = dRow.Cells(qbCostOfGoodsSoldIdx).Value.ToString
                    mpXref.QBCOGSAdultListID = dRow.Cells(qbCOGSAdultIdx).Value.ToString
                    mpXref.QBCOGSMedicalListID = dRow.Cells(qbCOGSMedicalIdx).Value.ToString
                    sNewXref.Add(mpXref)
                End If
            Next
            ' Orders rows by product type ignoring case; for example 'vapes' and 'Edibles' end up
            ' as 'Edibles', 'vapes'.
            If sNewXref.Count > 1 Then sNewXref.Sort(Function(x, y) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper)) 'sort the resulting list
            parentAppSettings.currentEntity.ProductXref = sNewXref
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Closes without touching the entity's ProductXref; the placeholder entries added to the
    ''' shared lists during setup stay in those lists.
    ''' </summary>
    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub SetupProductMapXrefGrid()
        Try
            'Sort the current lists of QB items and accounts from the common app settings and put "<Not Selected>" at the top
            Dim qbNotSelectedItem As New Item
            ' A cell holding this Id displays '<Not Selected>', which is why other methods blank a
            ' cell to show that nothing is chosen.
            qbNotSelectedItem.Id = ""
            qbNotSelectedItem.FullyQualifiedName = "<Not Selected>"

            ' One account placeholder object is used for all four account lists, so the same
            ' instance sits at the top of each.
            Dim qbNotSelectedAssetAcct As New Account
            qbNotSelectedAssetAcct.Id = ""
            qbNotSelectedAssetAcct.FullyQualifiedName = "<Not Selected>"

            ' The lists live in the shared app settings, so the placeholder goes in only when the
            ' first entry is not already "<Not Selected>". Reopening the dialog therefore does not
            ' add a second one. A list with exactly one entry is left unsorted and gets no
            ' placeholder; an empty one gets the placeholder alone.
            If parentAppSettings.qboNonInventoryItemList.Count <> 1 Then
                If parentAppSettings.qboNonInventoryItemList.Count = 0 OrElse parentAppSettings.qboNonInventoryItemList(0).FullyQualifiedName <> qbNotSelectedItem.FullyQualifiedName Then
                    parentAppSettings.qboNonInventoryItemList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                    parentAppSettings.qboNonInventoryItemList.Insert(0, qbNotSelectedItem)
                End If
            End If
            If parentAppSettings.qbInvAssetAccountList.Count <> 1 Then
                If parentAppSettings.qbInvAssetAccountList.Count = 0 OrElse parentAppSettings.qbInvAssetAccountList(0).FullyQualifiedName <> qbNotSelectedAssetAcct.FullyQualifiedName Then
                    parentAppSettings.qbInvAssetAccountList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                    parentAppSettings.qbInvAssetAccountList.Insert(0, qbNotSelectedAssetAcct)
                End If
            End If
            If parentAppSettings.qbCOGSAccountList.Count <> 1 Then
                If parentAppSettings.qbCOGSAccountList.Count = 0 OrElse parentAppSettings.qbCOGSAccountList(0).FullyQualifiedName <> qbNotSelectedAssetAcct.FullyQualifiedName Then
                    parentAppSettings.qbCOGSAccountList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                    parentAppSettings.qbCOGSAccountList.Insert(0, qbNotSelectedAssetAcct)
                End If
            End If
            If parentAppSettings.qbCOGSAdultAccountList.Count <> 1 Then
                If parentAppSettings.qbCOGSAdultAccountList.Count = 0 OrElse parentAppSettings.qbCOGSAdultAccountList(0).FullyQualifiedName <> qbNotSelectedAssetAcct.FullyQualifiedName Then
                    parentAppSettings.qbCOGSAdultAccountList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                    parentAppSettings.qbCOGSAdultAccountList.Insert(0, qbNotSelectedAssetAcct)
                End If
            End If
            If parentAppSettings.qbCOGSMedicalAccountList.Count <> 1 Then
                If parentAppSettings.qbCOGSMedicalAccountList.Count = 0 OrElse parentAppSettings.qbCOGSMedicalAccountList(0).FullyQualifiedName <> qbNotSelectedAssetAcct.FullyQualifiedName Then
                    parentAppSettings.qbCOGSMedicalAccountList.Sort(Function(x, y) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
                    parentAppSettings.qbCOGSMedicalAccountList.Insert(0, qbNotSelectedAssetAcct)
                End If
            End If

            meadowProductXRefList = New List(Of ProductXref)
            ' Rows come only from stored cross references and from Refresh; the user can delete
            ' rows but cannot type new ones.
            dgvProductMap.AllowUserToAddRows = False
            dgvProductMap.AllowUserToDeleteRows = True
            ' iColumn tracks the insert position. Both branches below add the same five combo
            ' columns in the same order, so the index lookups later do not depend on the flag.
            Dim iColumn As Integer = 0
            Call CommonMethod.InsertGridTextColumn(dgvProductMap, iColumn, "Meadow Product Type", "MeadowProductType", True, True, 150, "Cell", "", True, "")
            iColumn += 1
            Call CommonMethod.InsertGridComboBoxColumn(dgvProductMap, iColumn, "QB Item", "QBItem", False, True, 30, "Fill", "", False)
            iColumn += 1
            Call CommonMethod.InsertGridComboBoxColumn(dgvProductMap, iColumn, "QB Inventory Asset", "QBInventoryAsset", False, True, 30, "Fill", "", False)
            iColumn += 1
            'Hide Cost of Goods Sold depending upon the AdultMedical flag
            If parentAppSettings.currentEntity.BreakoutAdultMedical = False Then
                ' Between the branches, only the boolean arguments and widths (30 versus 5) swap
                ' between the single COGS column and the adult/medical pair, matching which of
                ' them ValidateGrid requires.
                Call CommonMethod.InsertGridComboBoxColumn(dgvProductMap, iColumn, "QB Cost of Goods Sold", "QBCostofGoodsSold", False, True, 30, "Fill", "", False)
                iColumn += 1
                Call CommonMethod.InsertGridComboBoxColumn(dgvProductMap, iColumn, "QB COGS Adult", "QBCOGSAdult", True, False, 5, "Fill", "", False)
                iColumn += 1
                Call CommonMethod.InsertGridComboBoxColumn(dgvProductMap, iColumn, "QB COGS Medical", "QBCOGSMedical", True, False, 5, "Fill", "", False)
                iColumn += 1
            Else
                Call CommonMethod.InsertGridComboBoxColumn(dgvProductMap, iColumn, "QB Cost of Goods Sold", "QBCostofGoodsSold", True, False, 5, "Fill", "", False)
                iColumn += 1
                Call CommonMethod.InsertGridComboBoxColumn(dgvProductMap, iColumn, "QB COGS Adult", "QBCOGSAdult", False, True, 30, "Fill", "", False)
                iColumn += 1
                Call CommonMethod.InsertGridComboBoxColumn(dgvProductMap, iColumn, "QB COGS Medical", "QBCOGSMedical", False, True, 30, "Fill", "", False)
                iColumn += 1
            End If

            ' Looked up by the same name string passed to the insert helpers, so renaming a column
            ' in one place but not the other breaks every cell access.
            meadowProductIdx = dgvProductMap.Columns.IndexOf(dgvProductMap.Columns("Meadow Product Type"))
            qbItemIdx = dgvProductMap.Columns.IndexOf(dgvProductMap.Columns("QB Item"))
            qbInventoryAssetIdx = dgvProductMap.Columns.IndexOf(dgvProductMap.Columns("QB Inventory Asset"))
            qbCostOfGoodsSoldIdx = dgvProductMap.Columns.IndexOf(dgvProductMap.Columns("QB Cost of Goods Sold"))
            qbCOGSAdultIdx = dgvProductMap.Columns.IndexOf(dgvProductMap.Columns("QB COGS Adult"))
            qbCOGSMedicalIdx = dgvProductMap.Columns.IndexOf(dgvProductMap.Columns("QB COGS Medical"))

            ' Each combo shows FullyQualifiedName but stores Id, and binds directly to the shared
            ' settings list that now starts with the placeholder.
            CType(dgvProductMap.Columns(qbItemIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
            CType(dgvProductMap.Columns(qbItemIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
            CType(dgvProductMap.Columns(qbItemIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qboNonInventoryItemList

            CType(dgvProductMap.Columns(qbInventoryAssetIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
            CType(dgvProductMap.Columns(qbInventoryAssetIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
            CType(dgvProductMap.Columns(qbInventoryAssetIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbInvAssetAccountList

            CType(dgvProductMap.Columns(qbCostOfGoodsSoldIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
            CType(dgvProductMap.Columns(qbCostOfGoodsSoldIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
            CType(dgvProductMap.Columns(qbCostOfGoodsSoldIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbCOGSAccountList

            CType(dgvProductMap.Columns(qbCOGSAdultIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
            CType(dgvProductMap.Columns(qbCOGSAdultIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
            CType(dgvProductMap.Columns(qbCOGSAdultIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbCOGSAdultAccountList

            CType(dgvProductMap.Columns(qbCOGSMedicalIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
            CType(dgvProductMap.Columns(qbCOGSMedicalIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
            CType(dgvProductMap.Columns(qbCOGSMedicalIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbCOGSMedicalAccountList

            ' Suppresses RowEnter while rows are written.
            initializing = True
            If meadowProductXRefList IsNot Nothing AndAlso meadowProductXRefList.Count > 0 Then
                'Load the product cross reference table
                For Each mpXref As ProductXref In meadowProductXRefList
                    Dim iPXrefRow As Integer = dgvProductMap.Rows.Add()
                    dgvProductMap.Rows(iPXrefRow).Cells(meadowProductIdx).Value = mpXref.MeadowValue
                    ' A stored id that matches exactly one list entry keeps that id; a blank id,
                    ' or one found zero times or more than once, falls back to the placeholder.
                    If String.IsNullOrEmpty(mpXref.QBItemListID) Then
                        dgvProductMap.Rows(iPXrefRow).Cells(qbItemIdx).Value = qbNotSelectedItem.Id
                    Else
                        Dim itmList = parentAppSettings.qboNonInventoryItemList.Where(Function(x) x.Id = mpXref.QBItemListID)
                        If itmList.Count = 1 Then
                            dgvProductMap.Rows(iPXrefRow).Cells(qbItemIdx).Value = itmList.Single.Id
                        Else
                            dgvProductMap.Rows(iPXrefRow).Cells(qbItemIdx).Value = qbNotSelectedItem.Id
                        End If
                    End If
                    If String.IsNullOrEmpty(mpXref.QBInventoryAssetListID) Then
                        dgvProductMap.Rows(iPXrefRow).Cells(qbInventoryAssetIdx).Value = qbNotSelectedAssetAcct.Id
                    Else
                        Dim acctList = parentAppSettings.qbInvAssetAccountList.Where(Function(x) x.Id = mpXref.QBInventoryAssetListID)
                        If acctList.Count = 1 Then
                            dgvProductMap.Rows(iPXrefRow).Cells(qbInventoryAssetIdx).Value = acctList.Single.Id
                        Else
                            dgvProductMap.Rows(iPXrefRow).Cells(qbInventoryAssetIdx).Value = qbNotSelectedAssetAcct.Id
                        End If
                    End If
                    If String.IsNullOrEmpty(mpXref.QBCostOfGoodsSoldListID) Then
                        dgvProductMap.Rows(iPXrefRow).Cells(qbCostOfGoodsSoldIdx).Value = qbNotSelectedAssetAcct.Id
                    Else
                        Dim acctList = parentAppSettings.qbCOGSAccountList.Where(Function(x) x.Id = mpXref.QBCostOfGoodsSoldListID)
                        If acctList.Count = 1 Then
                            dgvProductMap.Rows(iPXrefRow).Cells(qbCostOfGoodsSoldIdx).Value = acctList.Single.Id
                        Else
                            dgvProductMap.Rows(iPXrefRow).Cells(qbCostOfGoodsSoldIdx).Value = qbNotSelectedAssetAcct.Id
                        End If
                    End If
                    If String.IsNullOrEmpty(mpXref.QBCOGSAdultListID) Then
                        dgvProductMap.Rows(iPXrefRow).Cells(qbCOGSAdultIdx).Value = qbNotSelectedAssetAcct.Id
                    Else
                        Dim acctList = parentAppSettings.qbCOGSAdultAccountList.Where(Function(x) x.Id = mpXref.QBCOGSAdultListID)
                        If acctList.Count = 1 Then
                            dgvProductMap.Rows(iPXrefRow).Cells(qbCOGSAdultIdx).Value = acctList.Single.Id
                        Else
                            dgvProductMap.Rows(iPXrefRow).Cells(qbCOGSAdultIdx).Value = qbNotSelectedAssetAcct.Id
                        End If
                    End If
                    If String.IsNullOrEmpty(mpXref.QBCOGSMedicalListID) Then
                        dgvProductMap.Rows(iPXrefRow).Cells(qbCOGSMedicalIdx).Value = qbNotSelectedAssetAcct.Id
                    Else
                        Dim acctList = parentAppSettings.qbCOGSMedicalAccountList.Where(Function(x) x.Id = mpXref.QBCOGSMedicalListID)
                        If acctList.Count = 1 Then
                            dgvProductMap.Rows(iPXrefRow).Cells(qbCOGSMedicalIdx).Value = acctList.Single.Id
                        Else
                            dgvProductMap.Rows(iPXrefRow).Cells(qbCOGSMedicalIdx).Value = qbNotSelectedAssetAcct.Id
                        End If
                    End If
                Next
            Else
                If dgvProductMap.Rows.Count > 0 Then
                    dgvProductMap.Rows(0).Cells(qbItemIdx).Value = qbNotSelectedItem.Id
                    dgvProductMap.Rows(0).Cells(qbInventoryAssetIdx).Value = qbNotSelectedAssetAcct.Id
                    dgvProductMap.Rows(0).Cells(qbCostOfGoodsSoldIdx).Value = qbNotSelectedAssetAcct.Id
                    dgvProductMap.Rows(0).Cells(qbCOGSAdultIdx).Value = qbNotSelectedAssetAcct.Id
                    dgvProductMap.Rows(0).Cells(qbCOGSMedicalIdx).Value = qbNotSelectedAssetAcct.Id
                End If
            End If

            initializing = False

            'Set events after loading stored data
            AddHandler dgvProductMap.EditingControlShowing, AddressOf dgvProductMap_EditingControlShowing
            dgvProductMap.ClearSelection()

        Catch ex As Exception
            ' A failure during setup is reported and swallowed, so LoadSettings still goes on to
            ' LoadCurrentItems with whatever columns were built.
            MessageBox.Show("Error setting up Meadow Product Type grid:" & vbLf & vbLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs each time a combo cell enters edit mode. Switching the editor to owner draw lets
    ''' Cb_DrawItem show each entry's name as a tooltip while the list is open.
    ''' </summary>
    Private Sub dgvProductMap_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs)

        If TypeOf e.Control Is ComboBox Then
            Dim cb As ComboBox = TryCast(e.Control, ComboBox)
            If cb IsNot Nothing Then
                ' Gives the editing cell a regular-weight font based on the form's default font.
                e.CellStyle.Font = New Font(DefaultFont, FontStyle.Regular)
            End If
            'Occurs multiple times.  One for each comboBox in a cell
            cb.DrawMode = DrawMode.OwnerDrawFixed
            ' The grid reuses its editing combo, so the handlers of an earlier edit are removed first.
            RemoveHandler cb.DrawItem, AddressOf Cb_DrawItem
            RemoveHandler cb.DropDownClosed, AddressOf Cb_DropDownClosed
            AddHandler cb.DrawItem, New DrawItemEventHandler(AddressOf Cb_DrawItem)
            AddHandler cb.DropDownClosed, New EventHandler(AddressOf Cb_DropDownClosed)
        End If

    End Sub

    ''' <summary>
    ''' Draws each dropdown entry itself and, for the highlighted entry while the list is open,
    ''' shows its name in a tooltip for 2000 ms. The name is read by late binding, chosen by the
    ''' entry's type: Name for PaymentMethod, FullyQualifiedName for Account and Item, and a fixed
    ''' text for anything else.
    ''' </summary>
    Private Sub Cb_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs)
        If e.Index < 0 Then
            'when the ComboBox loses focus the drawing procedure is called with Index = -1. If it ends up using this index to access the list then a System.ArgumentOutOfRangeException is thrown.
            Return
        End If
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        ' e.Index is a position in the combo's Items, which here are the bound Item or Account
        ' objects.
        Dim itm As Object = cb.Items(e.Index)
        Dim itmText As String = cb.GetItemText(itm)
        Dim name As String = ""

        ' The type check compares the class name only, so any class with one of these names takes
        ' the same branch.
        If itm.GetType.UnderlyingSystemType.Name = "PaymentMethod" Then
            name = itm.Name
        ElseIf itm.GetType.UnderlyingSystemType.Name = "Account" Then
            name = itm.FullyQualifiedName
        ElseIf itm.GetType.UnderlyingSystemType.Name = "Item" Then
            name = itm.FullyQualifiedName
        Else
            name = "List Type not defined"
        End If

        e.DrawBackground()
        Using brush As New SolidBrush(e.ForeColor)
            ' The entry text comes from GetItemText, which follows the combo's DisplayMember, so
            ' it matches what the closed cell shows.
            e.Graphics.DrawString(itmText, e.Font, brush, e.Bounds)
        End Using
        ' During DroppedDown the Focus state marks the highlighted entry, so the tooltip follows
        ' the highlight as it moves.
        If (e.State And DrawItemState.Focus) = DrawItemState.Focus AndAlso cb.DroppedDown Then
            ToolTip1.Show(name, cb, 2000)
        End If
        e.DrawFocusRectangle()

    End Sub

    Private Sub Cb_DropDownClosed(sender As Object, e As EventArgs)
        'hide the tooltip when the dropdown is closed. The control calls DoDragDrop method to initialize drag and drop effect, when the mouse get into the dropdown region, the tooltip will display again
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        ToolTip1.Hide(cb)
    End Sub

    ''' <summary>
    ''' Writes each stored cross reference straight into a new row without checking the ids. An id
    ''' missing from the combo's list raises DataError when the cell is formatted, and that handler
    ''' blanks the cell so it shows the placeholder. A null or empty list adds nothing.
    ''' </summary>
    Private Sub LoadCurrentItems()

        If parentAppSettings.currentEntity.ProductXref IsNot Nothing AndAlso _
            parentAppSettings.currentEntity.ProductXref.Count > 0 Then
            Dim iProdXrefRow As Integer
            initializing = True
            For Each mpXref As ProductXref In parentAppSettings.currentEntity.ProductXref
                ' Each Add fires RowsAdded, which grows the form by 22 pixels from the second row
                ' on.
                iProdXrefRow = dgvProductMap.Rows.Add()
                dgvProductMap.Rows(iProdXrefRow).Cells(meadowProductIdx).Value = mpXref.MeadowValue
                dgvProductMap.Rows(iProdXrefRow).Cells(qbItemIdx).Value = mpXref.QBItemListID
                dgvProductMap.Rows(iProdXrefRow).Cells(qbInventoryAssetIdx).Value = mpXref.QBInventoryAssetListID
                dgvProductMap.Rows(iProdXrefRow).Cells(qbCostOfGoodsSoldIdx).Value = mpXref.QBCostOfGoodsSoldListID
                dgvProductMap.Rows(iProdXrefRow).Cells(qbCOGSAdultIdx).Value = mpXref.QBCOGSAdultListID
                dgvProductMap.Rows(iProdXrefRow).Cells(qbCOGSMedicalIdx).Value = mpXref.QBCOGSMedicalListID
            Next
            initializing = False
        End If

    End Sub

    ''' <summary>
    ''' Blanks every combo cell of the grid's new-row so it starts on '&lt;Not Selected&gt;'. This
    ''' is skipped while initializing, so rows being filled in code keep their values.
    ''' </summary>
    Private Sub dgvProductMap_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvProductMap.RowEnter

        If Not initializing Then
            If dgvProductMap.Rows(e.RowIndex).IsNewRow Then
                dgvProductMap.Rows(e.RowIndex).Cells(qbItemIdx).Value = ""
                dgvProductMap.Rows(e.RowIndex).Cells(qbInventoryAssetIdx).Value = ""
                dgvProductMap.Rows(e.RowIndex).Cells(qbCostOfGoodsSoldIdx).Value = ""
                dgvProductMap.Rows(e.RowIndex).Cells(qbCOGSAdultIdx).Value = ""
                dgvProductMap.Rows(e.RowIndex).Cells(qbCOGSMedicalIdx).Value = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks rows top to bottom and stops at the first failing row, leaving that row's offending
    ''' cell current and in edit mode. The required combos depend on BreakoutAdultMedical: item and
    ''' inventory asset always, then either the single COGS account or both the adult and medical
    ''' ones.
    ''' </summary>
    Private Function ValidateGrid() As Boolean

        ValidateGrid = True
        Dim bResumeUpdateEvents As Boolean = True
        For i As Integer = 0 To dgvProductMap.Rows.Count - 1
            Dim dgvRow As DataGridViewRow = dgvProductMap.Rows(i)
            If Not dgvRow.IsNewRow Then
                ' Product types are compared trimmed and upper-cased, so ' Edibles' and 'EDIBLES'
                ' count as duplicates.
                Dim compValue As String = dgvRow.Cells(meadowProductIdx).FormattedValue.ToString.Trim.ToUpper
                ' The test uses FormattedValue, the text shown, so any cell displaying the
                ' placeholder fails whatever value it holds.
                If dgvProductMap.Rows(i).Cells(qbItemIdx).FormattedValue = "<Not Selected>" Or _
                    dgvProductMap.Rows(i).Cells(qbInventoryAssetIdx).FormattedValue = "<Not Selected>" Or _
                    (Not parentAppSettings.currentEntity.BreakoutAdultMedical And _
                    dgvProductMap.Rows(i).Cells(qbCostOfGoodsSoldIdx).FormattedValue = "<Not Selected>") Or _
                    (parentAppSettings.currentEntity.BreakoutAdultMedical And _
                    dgvProductMap.Rows(i).Cells(qbCOGSAdultIdx).FormattedValue = "<Not Selected>") Or _
                    (parentAppSettings.currentEntity.BreakoutAdultMedical And _
                    dgvProductMap.Rows(i).Cells(qbCOGSMedicalIdx).FormattedValue = "<Not Selected>") Then
                    MessageBox.Show("QuickBooks Item, Inventory Asset, and Cost of Goods Sold accounts must be selected")
                    ValidateGrid = False
                    ' Focus goes to the first unselected cell in column order: item, then asset,
                    ' then the single COGS column, or adult before medical when broken out.
                    If dgvProductMap.Rows(i).Cells(qbItemIdx).FormattedValue = "<Not Selected>" Then
                        dgvProductMap.CurrentCell = dgvProductMap.Rows(i).Cells(qbItemIdx)
                        dgvProductMap.BeginEdit(True)
                    ElseIf dgvProductMap.Rows(i).Cells(qbInventoryAssetIdx).FormattedValue = "<Not Selected>" Then
                        dgvProductMap.CurrentCell = dgvProductMap.Rows(i).Cells(qbInventoryAssetIdx)
                        dgvProductMap.BeginEdit(True)
                    ElseIf parentAppSettings.currentEntity.BreakoutAdultMedical = False Then
                        dgvProductMap.CurrentCell = dgvProductMap.Rows(i).Cells(qbCostOfGoodsSoldIdx)
                        dgvProductMap.BeginEdit(True)
                    Else
                        If dgvProductMap.Rows(i).Cells(qbCOGSAdultIdx).FormattedValue = "<Not Selected>" Then 'adult COGS account
                            dgvProductMap.CurrentCell = dgvProductMap.Rows(i).Cells(qbCOGSAdultIdx)
                            dgvProductMap.BeginEdit(True)
                        Else
                            dgvProductMap.CurrentCell = dgvProductMap.Rows(i).Cells(qbCOGSMedicalIdx)
                            dgvProductMap.BeginEdit(True)
                        End If
                    End If
                End If
                ' The duplicate scan runs even after a missing-selection failure on the same row,
                ' so one row can raise both messages, and the later one moves the current cell to
                ' the product type. j mirrors the row index so row i is not compared with itself.
                Dim j As Integer = 0
                For Each itemRow As DataGridViewRow In dgvProductMap.Rows
                    If Not itemRow.IsNewRow And Not i = j Then
                        If itemRow.Cells(meadowProductIdx).FormattedValue.ToString.Trim.ToUpper = compValue Then
                            MessageBox.Show("The Meadow Product '" & itemRow.Cells(meadowProductIdx).FormattedValue.ToString.Trim & "' is already in the cross reference table.")

                            ValidateGrid = False
                            dgvProductMap.CurrentCell = dgvProductMap.Rows(i).Cells(meadowProductIdx)
                            dgvProductMap.BeginEdit(True)
                            Exit For
                        End If
                    End If
                    j += 1
                Next
                ' Ends the scan after the first failing row, so one click reports problems for one
                ' row only.
                If ValidateGrid = False Then Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Shrinks the form by 22 pixels per removal event while at least one row remains, pairing with
    ''' RowsAdded so the window height follows the rows. The shift is per event, not per row in
    ''' e.RowCount.
    ''' </summary>
    Private Sub dgvProductMap_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvProductMap.RowsRemoved

        If dgvProductMap.Rows.Count >= 1 Then
            'Make visible the datagrid's horizontal scrollbar if necessary
            Me.Height = Me.Height - 22
        End If

    End Sub

    ''' <summary>
    ''' Grows the form by 22 pixels per add event once there are two or more rows; for example,
    ''' adding three rows one by one passes counts 1, 2 and 3 and grows it 44 pixels.
    ''' </summary>
    Private Sub dgvProductMap_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles dgvProductMap.RowsAdded

        If dgvProductMap.Rows.Count > 1 Then
            'Make visible the datagrid's horizontal scrollbar if necessary
            Me.Height = Me.Height + 22
        End If

    End Sub

    ''' <summary>
    ''' A cell value the grid cannot show, such as a stored id absent from its combo list, is
    ''' replaced by the placeholder's Id. The cell then shows '&lt;Not Selected&gt;' instead of the
    ''' grid's default error dialog.
    ''' </summary>
    Private Sub dgvProductMap_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvProductMap.DataError

        dgvProductMap.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""

    End Sub

    ''' <summary>
    ''' Adds a row for each Meadow product type the grid lacks. Existing rows, including their
    ''' selections, are never changed or removed.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click

        Call WaitCursor()
        Dim uniqueList As New List(Of String)
        ' Refresh repaints the label immediately, because the API call below blocks the UI thread.
        lblStatus.Text = "Refreshing Products List"
        lblStatus.Refresh()
        Try
            Dim products As List(Of API.MeadowAPI.Products.Product)
            Try
                products = AppMethodHelper.MeadowAPI.GetProducts()
            Catch exApi As Exception
                Dim errMsg As String = ""
                If exApi.InnerException IsNot Nothing Then
                    errMsg = exApi.Message & vbLf & vbLf & exApi.InnerException.Message & vbLf & vbLf & exApi.StackTrace
                Else
                    errMsg = "Exception Error: " & exApi.Message & vbLf & vbLf & exApi.StackTrace
                End If
                MessageBox.Show(errMsg, "Exception Error", MessageBoxButtons.OK)
                products = New List(Of API.MeadowAPI.Products.Product)
            End Try

            Dim compareValue As String = ""
            For Each itm In products
                ' Each product contributes its trimmed primary category name, and repeats are
                ' dropped by string equality. A null category or name throws into the outer Catch.
                compareValue = itm.primaryCategory.name.Trim
                Dim RetVal As String = uniqueList.Find(Function(x) x = compareValue)
                If RetVal Is Nothing Then uniqueList.Add(compareValue)
            Next
            ' Sorted ignoring case, so new rows are appended in alphabetical order.
            uniqueList.Sort(Function(x, y) x.ToUpper.CompareTo(y.ToUpper))
        Catch ex As Exception
            ' Any other failure discards everything gathered so far, and no rows are added.
            MessageBox.Show("Exception Error: " + ex.Message, "Exception Error", MessageBoxButtons.OK)
            uniqueList = New List(Of String)
        Finally
            Call NormalCursor()
        End Try
        'Added to remove unexplained blank list entries returned from the AppMethodHelper products method
        For i = uniqueList.Count - 1 To 0 Step -1
            ' Walks backwards so RemoveAt does not shift entries still to be checked. A name made
            ' only of spaces is empty after Trim and is removed here.
            If String.IsNullOrEmpty(uniqueList(i)) Then uniqueList.RemoveAt(i)
        Next
        If uniqueList.Count > 0 Then
            Dim found As Boolean = False
            For Each uItm As String In uniqueList
                found = False
                For Each dRow As DataGridViewRow In dgvProductMap.Rows
                    If Not dRow.IsNewRow Then
                        ' The match is trimmed and ignores case, as in ValidateGrid; for example,
                        ' an existing 'Edibles' row blocks an API 'edibles'.
                        If dRow.Cells(meadowProductIdx).Value.ToString.ToUpper.Trim = uItm.ToUpper.Trim Then
                            found = True
                        End If
                    End If
                Next
                If found = False Then
                    ' Raised so RowEnter, which the Add can trigger, does not run while the new
                    ' row's cells are being set.
                    initializing = True
                    Dim itmRow As Integer = dgvProductMap.Rows.Add()
                    dgvProductMap.Rows(itmRow).Cells(meadowProductIdx).Value = uItm
                    ' Blank ids put every combo on the placeholder, so ValidateGrid demands
                    ' selections before Update will save.
                    dgvProductMap.Rows(itmRow).Cells(qbItemIdx).Value = ""
                    dgvProductMap.Rows(itmRow).Cells(qbInventoryAssetIdx).Value = ""
                    dgvProductMap.Rows(itmRow).Cells(qbCostOfGoodsSoldIdx).Value = ""
                    dgvProductMap.Rows(itmRow).Cells(qbCOGSAdultIdx).Value = ""
                    dgvProductMap.Rows(itmRow).Cells(qbCOGSMedicalIdx).Value = ""
                    initializing = False
                End If
            Next
        End If
        lblStatus.Text = ""
        lblStatus.Refresh()

    End Sub

    ''' <summary>
    ''' DoEvents lets the form repaint with the wait cursor before the blocking API call starts.
    ''' </summary>
    Private Sub WaitCursor()
        Me.Cursor = Cursors.WaitCursor
        Me.UseWaitCursor = True
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Undoes WaitCursor. It runs from Finally, so the cursor is restored even when the refresh
    ''' fails.
    ''' </summary>
    Private Sub NormalCursor()
        Me.UseWaitCursor = False
        Me.Cursor = Cursors.Default
        Application.DoEvents()
    End Sub

End Class
