Imports Intuit.Ipp.Data
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Private Async Function Bills() As Task

        Dim billStartDate As Date
        Dim billCutoffDate As Date

        entity = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity)

        ' When the saved settings hold exactly one entity with the selected Id, it replaces the
        ' combo item, so BillLastProcessed comes from settings; otherwise the combo item's own
        ' values are used.
        Dim filteredEntities = AppMethodHelper.appSettings.MeadowEntitySettings.Where(Function(x) x.Id = DirectCast(cmbSelectLocation.SelectedItem, AppClassHelper.MeadowEntity).Id)

        If filteredEntities.Count = 1 Then
            entity = filteredEntities.Single
        End If

        If cbCutoffDate.Checked And (dtCutoffDate.Value.Date <= entity.BillLastProcessed) Then
            If hideGUI = True Then
                CommonMethod.LogEntry(AppMethodHelper.logFile, "Cutoff date is before the last processed date", True)
            Else
                MessageBox.Show("Cutoff date is on or before the last processed date (" & entity.BillLastProcessed.ToShortDateString & ")")
                dbErrMessage = "Cutoff date is on or before the last processed date (" & entity.BillLastProcessed.ToShortDateString & ")"
            End If
        Else
            ' The range begins the day after the last processed date, e.g. last processed on day
            ' 10 gives a start of day 11.
            billStartDate = entity.BillLastProcessed.AddDays(1)
            ' The default end is yesterday, so the current day is never imported.
            billCutoffDate = DateTime.Now.AddDays(-1)

            'If the cutoffdate is set earlier than the current date, then use the cutoff date
            If cbCutoffDate.Checked And (dtCutoffDate.Value.Date < billCutoffDate) Then billCutoffDate = dtCutoffDate.Value.Date

            'Only use the DTPicker to set a range if the user has made a change and DTPicker is visible
            If dtBills.Checked And dtBills.Visible Then
                ' A single chosen day overrides both ends of the range and ignores the last
                ' processed date.
                billStartDate = dtBills.Value.Date
                billCutoffDate = billStartDate
            End If

            Try
                ' A failed fetch is only shown; the step below still runs on whatever POList
                ' holds.
                meadowData.PurchaseOrderData(entity, billStartDate, billCutoffDate)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Exception Error", MessageBoxButtons.OK)
            Finally
                lblStatus.Text = ""
                lblStatus.Refresh()
            End Try

            Try
                'Only do something if there are purchase orders to process
                If meadowData.POList.Count > 0 Then
                    Await ProcessBills(billStartDate, billCutoffDate)
                Else
                    CommonMethod.LogEntry(AppMethodHelper.logFile, "** No bills to process in the selected date range **", False)
                End If
            Catch ex As Exception
                Dim ExceptionError As String
                ExceptionError = "Exception error while processing Bills." & vbLf & vbLf & "Message: " & ex.Message & vbLf & vbLf & "Stack Trace: " & ex.StackTrace
                MessageBox.Show(ExceptionError, "Exception Error", MessageBoxButtons.OK)
            Finally
                lblStatus.Text = ""
                lblStatus.Refresh()
                ' Runs after success or failure, so every run ends disconnected from QuickBooks
                ' and the next run must reconnect.
                AppMethodHelper.ActiveQBORealmID = ""
                lblQBFileStatus.ForeColor = Color.Red
                lblQBFileStatus.Text = "Not connected to QuickBooks"
                lblQBFileStatus.Refresh()
            End Try

        End If

    End Function

End Class
