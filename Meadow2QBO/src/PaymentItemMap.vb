' Lets the user map each payment type found on Meadow orders to four QuickBooks references
' (payment method, deposit account, credit-memo payment item and offset item), then saves that
' mapping into the current entity of the shared settings. LoadSettings must run first. It stores
' the settings, builds the grid columns and their bound combo lists, then fills rows from the
' saved mapping. The refresh button pulls orders for a date window and appends a row for each
' payment name not yet in the grid, with every combo on the "<Not Selected>" placeholder. The
' update button validates that every row has all four selections and a unique name, then replaces
' the saved list and closes; the column index fields, the initializing flag and the shared lists
' tie these steps together.
Imports System.ComponentModel
Imports Intuit.Ipp.Data
Public Class PaymentItemMap


  ''' <summary>
  ''' Set by LoadSettings. Its QuickBooks lists feed the combo columns and its current entity
  ''' receives the saved mapping, so every other method depends on LoadSettings having run first.
  ''' </summary>
  Private parentAppSettings As AppSettingsTree
  Private meadowDataSource As MeadowData

  Private meadowPaymentItemXRefList As List(Of AppClassHelper.PaymentXref)

  ''' <summary>
  ''' Column positions resolved by name in SetupPaymentItemMapXrefGrid. All cell access goes through
  ''' these, so they hold valid values only after that method has run.
  ''' </summary>
  Private meadowpaymentItemIdx As Integer
  Private qbPaymentMethodIdx As Integer
  Private qbDepositAccountIdx As Integer
  Private qbCMPaymentItemIdx As Integer
  Private qbCMOffsetItemIdx As Integer
  ''' <summary>
  ''' True while rows are added from code, so that dgvPaymentItemMap_RowEnter leaves those rows
  ''' alone.
  ''' </summary>
  Private initializing As Boolean

  Friend Sub LoadSettings(ByVal appSettings As AppSettingsTree)
    parentAppSettings = appSettings

    lblStatus.Text = ""

    txtDaysForward.Text = 30
    ' The start is moved back one day and then days-forward minus one more, so the default window
    ' of 30 ends today: on day D the start is D-30, and btnRefresh_Click queries D-30 through
    ' D-30+30 = D.
    dtStartDate.Value = DateTime.Now.AddDays(-1).AddDays(-1 * (CInt(txtDaysForward.Text) - 1)).Date

    ' Columns and their indices must exist before LoadCurrentItems writes cells by index.
    SetupPaymentItemMapXrefGrid()

    LoadCurrentItems()

  End Sub


  Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
    WaitCursor()
    Dim meadowPaymentList As New List(Of String)
    lblStatus.Text = "Refreshing Payment Methods List"
    ' Refresh repaints the label at once, because the UI thread is about to block on the order
    ' request.
    lblStatus.Refresh()

    Try


      ' Orders are fetched from the start date through the start date plus the days-forward count.
      ' Any failure here is reported by the Catch below.
      Dim meadowOrderList As List(Of MeadowAPIHelper.MeadowAPI.Orders.Order) = AppMethodHelper.MeadowAPI.GetOrders(dtStartDate.Value.Date, dtStartDate.Value.AddDays(CInt(txtDaysForward.Text)).Date, 0, AppMethodHelper.adjustLocalTime)
      Dim currMeadowPayment As String = ""
      For Each currOrder As MeadowAPIHelper.MeadowAPI.Orders.Order In meadowOrderList
        ' An order with no payments gets a synthetic "Missing Payment" entry for its grand total,
        ' so such orders still yield a payment type that can be mapped.
        If currOrder.payments.Count = 0 Then
          Dim newPayment As New MeadowAPIHelper.MeadowAPI.Orders.Payment With {.name = "Missing Payment", .amount = currOrder.customerGrandTotal, .finalAmount = currOrder.customerGrandTotal,
            .fee = 0, .feePercent = 0, .feeAmount = 0}

          currOrder.payments.Add(newPayment)
        End If
        For Each currPayment As MeadowAPIHelper.MeadowAPI.Orders.Payment In currOrder.payments
          ' Null or blank names become an empty string, so all of them collect under one "" entry.
          If String.IsNullOrEmpty(currPayment.name) Then
            currMeadowPayment = ""
          Else
            currMeadowPayment = currPayment.name.Trim()
          End If

          ' This distinct check is exact and case-sensitive, so "Cash" and "CASH" can both be
          ' listed. The grid check below is case-insensitive and adds only one of them.
          Dim currItem As String = meadowPaymentList.Find(Function(x) x = currMeadowPayment)

          If currItem Is Nothing Then
            meadowPaymentList.Add(currMeadowPayment)
          End If

        Next
      Next
      ' Sorted so that new rows are appended in alphabetical order.
      meadowPaymentList.Sort(Function(x As String, y As String) x.CompareTo(y))

    Catch ex As Exception
      Dim innerMessage = ""
      If ex.InnerException IsNot Nothing Then
        innerMessage = ex.Message + vbLf + vbLf + ex.InnerException.Message + vbLf + vbLf + ex.StackTrace
      Else
        innerMessage = "Exception Error: " + ex.Message + vbLf + vbLf + ex.StackTrace
      End If
      MessageBox.Show(innerMessage, "Exception Error", MessageBoxButtons.OK)
      ' A failed fetch leaves an empty list, so no rows are added and the grid stays as it was.
      meadowPaymentList = New List(Of String)
    Finally
      NormalCursor()

    End Try

    If meadowPaymentList.Count > 0 Then
      Dim foundItem As Boolean = False
      For Each meadowPayment As String In meadowPaymentList
        foundItem = False
        For Each row As DataGridViewRow In dgvPaymentItemMap.Rows
          If Not row.IsNewRow Then
            ' Each name is compared, trimmed and upper-cased, with every existing row. This
            ' includes rows appended earlier in this same loop, so names differing only in case or
            ' outer spaces add a single row.
            If row.Cells(meadowpaymentItemIdx).Value.ToString.ToUpper.Trim = meadowPayment.ToUpper.Trim Then
              foundItem = True
            End If
          End If
        Next
        If foundItem = False Then
          ' The flag keeps RowEnter from acting while the row is added. Each combo cell gets "",
          ' the Id of the "<Not Selected>" placeholder, so it shows that text until the user picks
          ' an entry.
          initializing = True
          Dim i As Integer = dgvPaymentItemMap.Rows.Add()
          dgvPaymentItemMap.Rows(i).Cells(meadowpaymentItemIdx).Value = meadowPayment
          dgvPaymentItemMap.Rows(i).Cells(qbPaymentMethodIdx).Value = ""
          dgvPaymentItemMap.Rows(i).Cells(qbDepositAccountIdx).Value = ""
          dgvPaymentItemMap.Rows(i).Cells(qbCMPaymentItemIdx).Value = ""
          dgvPaymentItemMap.Rows(i).Cells(qbCMOffsetItemIdx).Value = ""
          initializing = False
        End If
      Next

    End If

    lblStatus.Text = ""
    lblStatus.Refresh()

  End Sub


  Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click

    ' When validation fails nothing is saved and the form stays open. ValidateGrid has already
    ' shown a message and moved to the offending cell.
    If ValidateGrid() Then
      Dim updateList As New List(Of AppClassHelper.PaymentXref)
      For Each row As DataGridViewRow In dgvPaymentItemMap.Rows
        If Not row.IsNewRow Then
          Dim updateItem As New AppClassHelper.PaymentXref
          ' Combo cell values are the Id members of the bound lists, so IDs, not display names,
          ' are stored. The payment name is trimmed.
          updateItem.MeadowValue = row.Cells(meadowpaymentItemIdx).Value.ToString.Trim
          updateItem.QBPaymentMethodListID = row.Cells(qbPaymentMethodIdx).Value.ToString
          updateItem.QBDepositAccountListID = row.Cells(qbDepositAccountIdx).Value.ToString
          updateItem.QBCMPaymentItemListID = row.Cells(qbCMPaymentItemIdx).Value.ToString
          updateItem.QBCMPaymentOffsetListID = row.Cells(qbCMOffsetItemIdx).Value.ToString

          updateList.Add(updateItem)
        End If
      Next

      If updateList.Count > 1 Then
        ' Rows are sorted case-insensitively by payment name before saving, so LoadCurrentItems
        ' shows them in that order the next time.
        updateList.Sort(Function(x As AppClassHelper.PaymentXref, y As AppClassHelper.PaymentXref) x.MeadowValue.ToUpper.CompareTo(y.MeadowValue.ToUpper))
      End If
      ' The whole saved list is replaced, so a row deleted from the grid is dropped from the
      ' mapping.
      parentAppSettings.currentEntity.PaymentItemXref = updateList
      Me.Close()

    End If

  End Sub

  Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
    Me.Close()
  End Sub

  Private Sub PaymentItemMap_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
  End Sub

  ''' <summary>
  ''' DoEvents lets the wait cursor paint before the blocking call in btnRefresh_Click. NormalCursor
  ''' mirrors it and runs from the Finally block, so the cursor is restored even after an exception.
  ''' </summary>
  Private Sub WaitCursor()
    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
    Me.UseWaitCursor = True
    System.Windows.Forms.Application.DoEvents()
  End Sub

  Private Sub NormalCursor()
    Me.UseWaitCursor = False
    Me.Cursor = System.Windows.Forms.Cursors.Default
    System.Windows.Forms.Application.DoEvents()

  End Sub


  Private Sub SetupPaymentItemMapXrefGrid()

    ' Placeholders with an empty Id. A cell whose value is "" therefore displays "<Not Selected>",
    ' and ValidateGrid looks for exactly that text.
    Dim qbPaymentMethodNone As New PaymentMethod
    qbPaymentMethodNone.Id = ""
    qbPaymentMethodNone.Name = "<Not Selected>"

    Dim qbDepositAcctNone As New Account
    qbDepositAcctNone.Id = ""
    qbDepositAcctNone.FullyQualifiedName = "<Not Selected>"

    Dim qbItemNone As New Item
    qbItemNone.Id = ""
    qbItemNone.FullyQualifiedName = "<Not Selected>"

    ' The lists live in the shared settings, so they are sorted and given the placeholder in
    ' place. The first-entry check keeps a second opening of this form from inserting the
    ' placeholder twice. A list with exactly one entry is left unchanged; an empty one gets the
    ' placeholder alone.
    If Not parentAppSettings.qbPaymentMethodList.Count = 1 AndAlso (parentAppSettings.qbPaymentMethodList.Count = 0 OrElse parentAppSettings.qbPaymentMethodList(0).Name <> qbPaymentMethodNone.Name) Then
      parentAppSettings.qbPaymentMethodList.Sort(Function(x As PaymentMethod, y As PaymentMethod) x.Name.CompareTo(y.Name))
      parentAppSettings.qbPaymentMethodList.Insert(0, qbPaymentMethodNone)
    End If

    If Not parentAppSettings.qbDepositAccountList.Count = 1 AndAlso (parentAppSettings.qbDepositAccountList.Count = 0 OrElse parentAppSettings.qbDepositAccountList(0).FullyQualifiedName <> qbDepositAcctNone.FullyQualifiedName) Then
      parentAppSettings.qbDepositAccountList.Sort(Function(x As Account, y As Account) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
      parentAppSettings.qbDepositAccountList.Insert(0, qbDepositAcctNone)
    End If

    If Not parentAppSettings.qbCMPaymentItemList.Count = 1 AndAlso (parentAppSettings.qbCMPaymentItemList.Count = 0 OrElse parentAppSettings.qbCMPaymentItemList(0).FullyQualifiedName <> qbItemNone.FullyQualifiedName) Then
      parentAppSettings.qbCMPaymentItemList.Sort(Function(x As Item, y As Item) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
      parentAppSettings.qbCMPaymentItemList.Insert(0, qbItemNone)
    End If

    If Not parentAppSettings.qbCMPaymentOffsetItemList.Count = 1 AndAlso (parentAppSettings.qbCMPaymentOffsetItemList.Count = 0 OrElse parentAppSettings.qbCMPaymentOffsetItemList(0).FullyQualifiedName <> qbItemNone.FullyQualifiedName) Then
      parentAppSettings.qbCMPaymentOffsetItemList.Sort(Function(x As Item, y As Item) x.FullyQualifiedName.CompareTo(y.FullyQualifiedName))
      parentAppSettings.qbCMPaymentOffsetItemList.Insert(0, qbItemNone)
    End If

    meadowPaymentItemXRefList = New List(Of AppClassHelper.PaymentXref)

    ' Users cannot add rows directly; rows come only from saved data or from the refresh button.
    ' Users can delete rows.
    dgvPaymentItemMap.AllowUserToAddRows = False
    dgvPaymentItemMap.AllowUserToDeleteRows = True


    Dim col As Integer = 0

    CommonMethod.InsertGridTextColumn(dgvPaymentItemMap, col, "Meadow Payment Type", "MeadowPayment", True, True, 150, "Cell", "", True, "")
    col += 1
    CommonMethod.InsertGridComboBoxColumn(dgvPaymentItemMap, col, "QB Payment Method", "QBPaymentMethod", False, True, 30, "Fill", "", False)
    col += 1
    CommonMethod.InsertGridComboBoxColumn(dgvPaymentItemMap, col, "QB Deposit Account", "QBDepositAccount", False, True, 30, "Fill", "", False)
    col += 1
    CommonMethod.InsertGridComboBoxColumn(dgvPaymentItemMap, col, "QB CM Payment Item", "QBPaymentItem", False, True, 30, "Fill", "", False)
    col += 1
    CommonMethod.InsertGridComboBoxColumn(dgvPaymentItemMap, col, "QB CM Offset Item", "QBOffsetItem", False, True, 30, "Fill", "", False)
    col += 1

    ' Indices are looked up by column name rather than taken from col, and every later cell access
    ' uses them.
    meadowpaymentItemIdx = dgvPaymentItemMap.Columns.IndexOf(dgvPaymentItemMap.Columns("Meadow Payment Type"))
    qbPaymentMethodIdx = dgvPaymentItemMap.Columns.IndexOf(dgvPaymentItemMap.Columns("QB Payment Method"))
    qbDepositAccountIdx = dgvPaymentItemMap.Columns.IndexOf(dgvPaymentItemMap.Columns("QB Deposit Account"))
    qbCMPaymentItemIdx = dgvPaymentItemMap.Columns.IndexOf(dgvPaymentItemMap.Columns("QB CM Payment Item"))
    qbCMOffsetItemIdx = dgvPaymentItemMap.Columns.IndexOf(dgvPaymentItemMap.Columns("QB CM Offset Item"))

    ' With ValueMember "Id", each cell holds the chosen entry's Id string and shows its Name or
    ' FullyQualifiedName. A value that matches no Id in the list makes the grid raise DataError.
    CType(dgvPaymentItemMap.Columns(qbPaymentMethodIdx), DataGridViewComboBoxColumn).DisplayMember = "Name"
    CType(dgvPaymentItemMap.Columns(qbPaymentMethodIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
    CType(dgvPaymentItemMap.Columns(qbPaymentMethodIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbPaymentMethodList

    CType(dgvPaymentItemMap.Columns(qbDepositAccountIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
    CType(dgvPaymentItemMap.Columns(qbDepositAccountIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
    CType(dgvPaymentItemMap.Columns(qbDepositAccountIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbDepositAccountList

    CType(dgvPaymentItemMap.Columns(qbCMPaymentItemIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
    CType(dgvPaymentItemMap.Columns(qbCMPaymentItemIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
    CType(dgvPaymentItemMap.Columns(qbCMPaymentItemIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbCMPaymentItemList

    CType(dgvPaymentItemMap.Columns(qbCMOffsetItemIdx), DataGridViewComboBoxColumn).DisplayMember = "FullyQualifiedName"
    CType(dgvPaymentItemMap.Columns(qbCMOffsetItemIdx), DataGridViewComboBoxColumn).ValueMember = "Id"
    CType(dgvPaymentItemMap.Columns(qbCMOffsetItemIdx), DataGridViewComboBoxColumn).DataSource = parentAppSettings.qbCMPaymentOffsetItemList

    initializing = True

    If Not meadowPaymentItemXRefList Is Nothing AndAlso meadowPaymentItemXRefList.Count > 0 Then

      For Each xrefItem As AppClassHelper.PaymentXref In meadowPaymentItemXRefList

        Dim newRowIdx As Integer = dgvPaymentItemMap.Rows.Add()
        dgvPaymentItemMap.Rows(newRowIdx).Cells(meadowpaymentItemIdx).Value = xrefItem.MeadowValue
        If String.IsNullOrEmpty(xrefItem.QBPaymentMethodListID) Then
          dgvPaymentItemMap.Rows(newRowIdx).Cells(qbPaymentMethodIdx).Value = qbPaymentMethodNone.Id
        Else
          ' A stored ID is kept only when exactly one list entry carries it. No match, or several
          ' matches, falls back to the placeholder's empty Id.
          Dim qbPaymentMethodMatch As IEnumerable(Of PaymentMethod) = parentAppSettings.qbPaymentMethodList.Where(Function(x) (x.Id = xrefItem.QBPaymentMethodListID))
          If qbPaymentMethodMatch.Count = 1 Then
            dgvPaymentItemMap.Rows(newRowIdx).Cells(qbPaymentMethodIdx).Value = qbPaymentMethodMatch.Single.Id
          Else
            dgvPaymentItemMap.Rows(newRowIdx).Cells(qbPaymentMethodIdx).Value = qbPaymentMethodNone.Id
          End If
        End If

        If String.IsNullOrEmpty(xrefItem.QBDepositAccountListID) Then
          dgvPaymentItemMap.Rows(newRowIdx).Cells(qbDepositAccountIdx).Value = qbDepositAcctNone.Id
        Else
          Dim qbDepositAcctMatch As IEnumerable(Of Account) = parentAppSettings.qbDepositAccountList.Where(Function(x) (x.Id = xrefItem.QBDepositAccountListID))
          If qbDepositAcctMatch.Count = 1 Then
            dgvPaymentItemMap.Rows(newRowIdx).Cells(qbDepositAccountIdx).Value = qbDepositAcctMatch.Single.Id
          Else
            dgvPaymentItemMap.Rows(newRowIdx).Cells(qbDepositAccountIdx).Value = qbItemNone.Id
          End If
        End If

        If String.IsNullOrEmpty(xrefItem.QBCMPaymentItemListID) Then
          dgvPaymentItemMap.Rows(newRowIdx).Cells(qbCMPaymentItemIdx).Value = qbItemNone.Id
        Else
          Dim qbPaymentItemMatch As IEnumerable(Of Intuit.Ipp.Data.Item) = parentAppSettings.qbCMPaymentItemList.Where(Function(x) (x.Id = xrefItem.QBCMPaymentItemListID))
          If qbPaymentItemMatch.Count = 1 Then
            dgvPaymentItemMap.Rows(newRowIdx).Cells(qbCMPaymentItemIdx).Value = qbPaymentItemMatch.Single.Id
          Else
            dgvPaymentItemMap.Rows(newRowIdx).Cells(qbCMPaymentItemIdx).Value = qbItemNone.Id
          End If
        End If

        If String.IsNullOrEmpty(xrefItem.QBCMPaymentOffsetListID) Then
          dgvPaymentItemMap.Rows(newRowIdx).Cells(qbCMOffsetItemIdx).Value = qbItemNone.Id
        Else
          Dim qbOffsetItemMatch As IEnumerable(Of Intuit.Ipp.Data.Item) = parentAppSettings.qbCMPaymentOffsetItemList.Where(Function(x) (x.Id = xrefItem.QBCMPaymentOffsetListID))
          If qbOffsetItemMatch.Count = 1 Then
            dgvPaymentItemMap.Rows(newRowIdx).Cells(qbCMOffsetItemIdx).Value = qbOffsetItemMatch.Single.Id
          Else
            dgvPaymentItemMap.Rows(newRowIdx).Cells(qbCMOffsetItemIdx).Value = qbItemNone.Id
          End If
        End If
      Next

    Else
      If dgvPaymentItemMap.Rows.Count > 0 Then
        dgvPaymentItemMap.Rows(0).Cells(qbPaymentMethodIdx).Value = qbPaymentMethodNone.Id
        dgvPaymentItemMap.Rows(0).Cells(qbDepositAccountIdx).Value = qbDepositAcctNone.Id
        dgvPaymentItemMap.Rows(0).Cells(qbCMPaymentItemIdx).Value = qbItemNone.Id
        dgvPaymentItemMap.Rows(0).Cells(qbCMOffsetItemIdx).Value = qbItemNone.Id
      End If
    End If

    initializing = False

    ' Attached in code so that each combo editor is switched to owner drawing when it opens.
    AddHandler dgvPaymentItemMap.EditingControlShowing, AddressOf dgvPaymentItemMap_EditingControlShowing
    dgvPaymentItemMap.ClearSelection()

  End Sub
  ''' <summary>
  ''' Owner-draw fixed mode makes the combo raise DrawItem for every visible entry, and Cb_DrawItem
  ''' uses that to draw the text and show a tooltip.
  ''' </summary>
  Private Sub dgvPaymentItemMap_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
    If TypeOf e.Control Is ComboBox Then
      Dim cb As ComboBox = TryCast(e.Control, ComboBox)
      cb.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
      ' The grid reuses its editing combo, so the handlers of an earlier edit are removed first.
      RemoveHandler cb.DrawItem, AddressOf Cb_DrawItem
      RemoveHandler cb.DropDownClosed, AddressOf Cb_DropDownClosed
      AddHandler cb.DrawItem, AddressOf Cb_DrawItem
      AddHandler cb.DropDownClosed, AddressOf Cb_DropDownClosed
    End If
  End Sub

  Private Sub Cb_DrawItem(sender As Object, e As DrawItemEventArgs)

    ' An index of -1 arrives when the combo has no current item, and then there is nothing to draw
    ' or describe.
    If e.Index < 0 Then
      Return
    End If

    Dim codeCombobox As ComboBox = TryCast(sender, ComboBox)

    Dim currentItem As Object = codeCombobox.Items(e.Index)
    ' GetItemText applies the column's DisplayMember, so the drawn text matches what the closed
    ' cell shows.
    Dim currentCode As String = codeCombobox.GetItemText(currentItem)
    Dim toolTipText As String = ""

    ' The tooltip text is chosen by the runtime type name and read through late binding. For each
    ' of the three list types it is the same member the column displays, so a name wider than the
    ' drop-down can be read in full. Any other type gets a fixed fallback text.
    If currentItem.GetType().UnderlyingSystemType.Name = "PaymentMethod" Then
      toolTipText = currentItem.Name
    ElseIf currentItem.GetType().UnderlyingSystemType.Name = "Account" Then
      toolTipText = currentItem.FullyQualifiedName
    ElseIf currentItem.GetType().UnderlyingSystemType.Name = "Item" Then
      toolTipText = currentItem.FullyQualifiedName
    Else
      toolTipText = "List Type not defined"
    End If

    ' The background is drawn first, then the text in the state's fore colour, then the focus
    ' rectangle; drawing the background later would cover the text.
    e.DrawBackground()
    Using brush As New SolidBrush(e.ForeColor)
      e.Graphics.DrawString(currentCode, e.Font, brush, e.Bounds)
    End Using
    ' Only the highlighted entry of an open list shows the tooltip, for 2000 ms, beside the combo.
    If (e.State And DrawItemState.Focus) = DrawItemState.Focus AndAlso codeCombobox.DroppedDown Then
      ToolTip1.Show(toolTipText, codeCombobox, 2000)
    End If
    e.DrawFocusRectangle()
  End Sub

  ''' <summary>
  ''' Hides the tooltip when the list closes, so it does not outlast the selection.
  ''' </summary>
  Private Sub Cb_DropDownClosed(sender As Object, e As EventArgs)
    Dim codeCombobox As ComboBox = TryCast(sender, ComboBox)
    Me.ToolTip1.Hide(codeCombobox)
  End Sub
  Private Sub LoadCurrentItems()
    ' PaymentItemXref must be a list, though it may be empty. Stored IDs are written straight into
    ' the combo cells. An ID no longer in its list raises DataError when the grid formats the
    ' cell, and dgvPaymentItemMap_DataError then resets that cell to the placeholder.
    If parentAppSettings.currentEntity.PaymentItemXref.Count > 0 Then
      initializing = True
      For Each xrefItem As AppClassHelper.PaymentXref In parentAppSettings.currentEntity.PaymentItemXref
        Dim i As Integer = dgvPaymentItemMap.Rows.Add()
        dgvPaymentItemMap.Rows(i).Cells(Me.meadowpaymentItemIdx).Value = xrefItem.MeadowValue
        dgvPaymentItemMap.Rows(i).Cells(Me.qbPaymentMethodIdx).Value = xrefItem.QBPaymentMethodListID
        dgvPaymentItemMap.Rows(i).Cells(Me.qbDepositAccountIdx).Value = xrefItem.QBDepositAccountListID
        dgvPaymentItemMap.Rows(i).Cells(Me.qbCMPaymentItemIdx).Value = xrefItem.QBCMPaymentItemListID
        dgvPaymentItemMap.Rows(i).Cells(Me.qbCMOffsetItemIdx).Value = xrefItem.QBCMPaymentOffsetListID
      Next
      initializing = False
    End If
  End Sub

  Private Sub dgvPaymentItemMap_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPaymentItemMap.RowEnter
    If Not initializing Then
      ' Outside programmatic loads, a new row the user enters gets "" in each combo cell, which is
      ' the placeholder.
      If dgvPaymentItemMap.Rows(e.RowIndex).IsNewRow Then
        dgvPaymentItemMap.Rows(e.RowIndex).Cells(Me.qbPaymentMethodIdx).Value = ""
        dgvPaymentItemMap.Rows(e.RowIndex).Cells(Me.qbDepositAccountIdx).Value = ""
        dgvPaymentItemMap.Rows(e.RowIndex).Cells(Me.qbCMPaymentItemIdx).Value = ""
        dgvPaymentItemMap.Rows(e.RowIndex).Cells(Me.qbCMOffsetItemIdx).Value = ""
      End If
    End If

  End Sub

  ''' <summary>
  ''' Checks rows from top to bottom and stops after the first row with a missing selection or a
  ''' duplicate payment name, returning False. The user sees a message and is left editing the
  ''' offending cell.
  ''' </summary>
  Private Function ValidateGrid() As Boolean
    Dim result As Boolean = True

    Dim isValid As Boolean = True

    For rowIDX As Integer = 0 To dgvPaymentItemMap.Rows.Count - 1

      Dim currentRow As DataGridViewRow = dgvPaymentItemMap.Rows(rowIDX)
      If Not currentRow.IsNewRow Then

        Dim currentValue As String = currentRow.Cells(meadowpaymentItemIdx).FormattedValue.ToString.Trim.ToUpper

        ' A missing selection is detected by its displayed text, so this depends on the
        ' placeholder names set in SetupPaymentItemMapXrefGrid staying "<Not Selected>".
        If dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbPaymentMethodIdx).FormattedValue = "<Not Selected>" _
              Or dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbDepositAccountIdx).FormattedValue = "<Not Selected>" _
              Or dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbCMPaymentItemIdx).FormattedValue = "<Not Selected>" _
              Or dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbCMOffsetItemIdx).FormattedValue = "<Not Selected>" Then
          MessageBox.Show("QuickBooks Payment Method, Item, and Offset must be selected")
          result = False

          ' The first missing cell is chosen in column order: payment method, deposit account,
          ' payment item, then offset item.
          If dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbPaymentMethodIdx).FormattedValue = "<Not Selected>" Then
            dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbPaymentMethodIdx)
            dgvPaymentItemMap.BeginEdit(True)
          ElseIf dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbDepositAccountIdx).FormattedValue = "<Not Selected>" Then
            dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbDepositAccountIdx)
            dgvPaymentItemMap.BeginEdit(True)
          ElseIf dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbCMPaymentItemIdx).FormattedValue = "<Not Selected>" Then
            dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbCMPaymentItemIdx)
            dgvPaymentItemMap.BeginEdit(True)
          Else
            dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(rowIDX).Cells(Me.qbCMOffsetItemIdx)
            dgvPaymentItemMap.BeginEdit(True)
          End If

        End If
        ' innerCounter tracks the index of checkRow, so a row is never compared with itself. The
        ' comparison is trimmed and case-insensitive. For example, with rows "Cash", "VISA" and "
        ' cash", checking row 0 gives "CASH", which matches row 2; the message quotes "cash" and
        ' focus goes to row 0's payment name cell.
        Dim innerCounter As Integer = 0
        For Each checkRow As DataGridViewRow In dgvPaymentItemMap.Rows
          If Not checkRow.IsNewRow And rowIDX <> innerCounter Then


            If checkRow.Cells(meadowpaymentItemIdx).FormattedValue.ToString.Trim.ToUpper = currentValue Then
              MessageBox.Show("The Meadow Payment '" + checkRow.Cells(meadowpaymentItemIdx).FormattedValue.ToString.Trim + "' is already in the cross reference table.")
              result = False
              dgvPaymentItemMap.CurrentCell = dgvPaymentItemMap.Rows(rowIDX).Cells(meadowpaymentItemIdx)
              dgvPaymentItemMap.BeginEdit(True)
              Exit For
            End If

          End If
          innerCounter += 1
        Next

        ' A single row can raise both messages, missing selection and duplicate, before the outer
        ' loop ends. In that case focus ends on the payment name cell.
        If result = False Then
          Exit For
        End If

      End If

    Next

    Return result
  End Function

  Private Sub dgvPaymentItemMap_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles dgvPaymentItemMap.DataError
    ' A cell value that is not an Id in its combo list is replaced with "". The cell then shows
    ' the placeholder, and handling the event keeps the grid's default error dialog from
    ' appearing.
    dgvPaymentItemMap.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
  End Sub

  Private Sub txtDaysForward_Validating(sender As Object, e As CancelEventArgs) Handles txtDaysForward.Validating
    Dim daysForward As Integer = 0

    ' Blank text passes validation. Otherwise the text must parse as an integer of at least 1, or
    ' focus stays in the box.
    If Not String.IsNullOrEmpty(txtDaysForward.Text.Trim) Then
      If Integer.TryParse(txtDaysForward.Text.Trim, daysForward) Then
        If daysForward < 1 Then
          MessageBox.Show("The Days Back greater than 0", "Invalid Value", MessageBoxButtons.OK)
          e.Cancel = True
        End If
      Else
        MessageBox.Show("The Meadow ID must be an integer", "Invalid Value", MessageBoxButtons.OK)
        e.Cancel = True
      End If
    End If
  End Sub


  Private Sub txtDaysForward_Validated(sender As Object, e As EventArgs) Handles txtDaysForward.Validated
    If Not String.IsNullOrEmpty(txtDaysForward.Text.Trim) Then
      ' Rewrites the accepted value in canonical form, so "007" becomes "7". Blank text is left
      ' unchanged.
      txtDaysForward.Text = CInt(txtDaysForward.Text).ToString

    End If

  End Sub
End Class
