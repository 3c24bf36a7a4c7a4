' Declares the fields of a Windows Forms settings form marked DesignerGenerated: WithEvents
' references to its combo boxes, check boxes, labels, text boxes, a link label, a button and a
' vendor grid, followed by the form's working state. That state pairs lists of AppClassHelper
' records (QB file info, entities, cross-references) with lists of Intuit IPP data objects such as
' customers, classes, departments, items, accounts, vendors and payment methods, plus index, flag
' and preference fields. No field is initialized where it is declared, so every list starts as
' Nothing, every Integer as 0, every Boolean as False and the Date as Date.MinValue.
Imports System.Data.SqlClient
Imports System.Data.OleDb

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class AppSettingsTree
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend WithEvents makes each control reachable from code in the same assembly and lets
    ''' Handles clauses bind to its events; assigning a new control to one of these fields moves the
    ''' bound handlers from the old control to the new one.
    ''' </summary>
    Friend WithEvents cmbDropClearingAccount As ComboBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents cmbBillShipHandleAccount As ComboBox
    Friend WithEvents lblShipHandleAccount As Label
    Friend WithEvents lnkMapProducts As LinkLabel
    Friend WithEvents cbBillMeadowIDRefNum As CheckBox
    Friend WithEvents lblBillMeadowIDRefNum As Label
    Friend WithEvents lblDebitRoundUpInterval As Label
    Friend WithEvents txtDebitRoundUpInterval As TextBox
    Friend WithEvents lblDebitRoundUp As Label
    Friend WithEvents cbDebitRoundUp As CheckBox
    Friend WithEvents lblMedicalGroupBy As Label
    Friend WithEvents cmbGroupAdultMedicalBy As ComboBox
    Friend WithEvents lblAdultMedical As Label
    Friend WithEvents cbBreakoutAdultMedical As CheckBox
    Friend WithEvents cmbQBDepartment As ComboBox
    Friend WithEvents lblQBDepartment As Label
    Friend WithEvents btnTestAPIConnection As Button
    Friend WithEvents txtAPIClientKey As TextBox
    Friend WithEvents lblClientID As Label
    Friend WithEvents lblVendorXref As Label
    Friend WithEvents dgvVendorXref As DataGridView
    Friend WithEvents lblBillUseVendorMap As Label
    Friend WithEvents cbBillUseVendorMap As CheckBox

#Region "Internal Constants"
    ''' <summary>
    ''' Despite the region name, these are mutable String fields that start as Nothing, not
    ''' constants.
    ''' </summary>
    Private compName As String
    Private dbErrMessage As String
    Private origAppFolder As String
#End Region

#Region "Internal Properties"
    ''' <summary>
    ''' Each list stays Nothing, not empty, until it is assigned, so code that reads one before it
    ''' is loaded must check for Nothing first.
    ''' </summary>
    Private qbFileInfoList As List(Of AppClassHelper.QBFileInfo)
    Private currentQBFileInfo As AppClassHelper.QBFileInfo
    Private initialQBFileInfo As AppClassHelper.QBFileInfo
    Private lbQBFileInfoLastIndex As Integer    ' saved just before listbox onleave event fires, set focus back on it if necessary

    Private entitySettingsList As List(Of AppClassHelper.MeadowEntity)
    ''' <summary>
    ''' currentEntity is Friend while initialEntity is Private, so other code in the assembly can
    ''' read or replace the current entity but not the initial one.
    ''' </summary>
    Friend currentEntity As AppClassHelper.MeadowEntity
    Private initialEntity As AppClassHelper.MeadowEntity

    Private qbCustomerList As List(Of Intuit.Ipp.Data.Customer)
    Private qbClassList As List(Of Intuit.Ipp.Data.Class)
    Private qbDepartmentList As List(Of Intuit.Ipp.Data.Department)
    Friend qbAllServiceItemList As List(Of Intuit.Ipp.Data.Item)    ' 3.37 THIS IS A SUPERSET INCLUDING NON-INVENTORY, SERVICE, GROUP, AND FIXED ASSET ITEMS
    Private qbAllAccountList As List(Of Intuit.Ipp.Data.Account)
    ''' <summary>
    ''' The Friend lists, such as deposit accounts, sales tax items and payment methods, are visible
    ''' across the assembly; the Private lists are visible only inside this class.
    ''' </summary>
    Friend qbDepositAccountList As List(Of Intuit.Ipp.Data.Account)

    ''' <summary>
    ''' Every item list here shares the type List(Of Intuit.Ipp.Data.Item) and differs only by
    ''' field, so each one can hold its own subset of items.
    ''' </summary>
    Friend qbSalesTaxItemList As List(Of Intuit.Ipp.Data.Item)
    Private qbLoyaltyItemList As List(Of Intuit.Ipp.Data.Item)
    Private qbFeesItemList As List(Of Intuit.Ipp.Data.Item)
    Private qbCreditItemList As List(Of Intuit.Ipp.Data.Item)
    Private qbAdjustmentItemList As List(Of Intuit.Ipp.Data.Item)
    Private qbTotalSalesOffsetItemList As List(Of Intuit.Ipp.Data.Item)
    Friend qbPaymentMethodList As List(Of Intuit.Ipp.Data.PaymentMethod)
    Friend qbCMPaymentItemList As List(Of Intuit.Ipp.Data.Item)
    Friend qbCMPaymentOffsetItemList As List(Of Intuit.Ipp.Data.Item)
    Private qbDebitOffsetItemList As List(Of Intuit.Ipp.Data.Item)
    Private qbDiscountItemList As List(Of Intuit.Ipp.Data.Item)
    Private qbReturnItemList As List(Of Intuit.Ipp.Data.Item)

    Private qbBillAPAccountList As List(Of Intuit.Ipp.Data.Account)
    Private qbBillExciseCOGSAccountList As List(Of Intuit.Ipp.Data.Account)
    Private qbBillShipHandleAccountList As List(Of Intuit.Ipp.Data.Account)
    Private qbDropClearingAccountList As List(Of Intuit.Ipp.Data.Account)
    ' inventory 3.37
    Friend qboNonInventoryItemList As List(Of Intuit.Ipp.Data.Item)   ' v2.120 this is del by category item with a gl account
    Friend qbInvAssetAccountList As List(Of Intuit.Ipp.Data.Account)
    Friend qbCOGSAccountList As List(Of Intuit.Ipp.Data.Account)
    Friend qbCOGSAdultAccountList As List(Of Intuit.Ipp.Data.Account)
    Friend qbCOGSMedicalAccountList As List(Of Intuit.Ipp.Data.Account)

    Private qbVendorList As List(Of Intuit.Ipp.Data.Vendor)

    Private meadowVendorList As List(Of AppClassHelper.MeadowXref)
    ''' <summary>
    ''' These indexes start at 0, which is also a valid list position, so 0 on its own cannot mean
    ''' that nothing is selected.
    ''' </summary>
    Private meadowVendorIdx As Integer
    Private qbVendorIdx As Integer

    Private qbCashDropAccountList As List(Of Intuit.Ipp.Data.Account)
    Private meadowCashDropXRefList As List(Of AppClassHelper.MeadowXref)
    ''' <summary>
    ''' The cash drop and inventory adjustment indexes also start at 0, with the same limit on using
    ''' 0 to mean no selection.
    ''' </summary>
    Private meadowCashDropToFromIdx As Integer
    Private qbCashDropAcctIdx As Integer
    Private meadowInvAdjustReasonIdx As Integer
    Private qbInvAdjustReasonAcctIdx As Integer

    Private qbInvAdjustAccountList As List(Of Intuit.Ipp.Data.Account)
    Private meadowInvAdjustXRefList As List(Of AppClassHelper.MeadowXref)

    Private lbEntityLastIndex As Integer
    Private defaultSharedFolderPath As String
    ''' <summary>
    ''' All three flags start False until code sets them.
    ''' </summary>
    Private dataChanged As Boolean
    Private initializing As Boolean
    Private changemode As Boolean
    Private defaultProcessDate As Date   ' v1.070 set processing of closed days

    Private companyPreferences As Intuit.Ipp.Data.Preferences
    ''' <summary>
    ''' Until preferences are loaded, these tracking flags stay False, so class tracking by
    ''' transaction or by line reads as off.
    ''' </summary>
    Private classTrackingEnabled As Boolean
    Private classTrackingByTxn As Boolean
    Private classTrackingByLine As Boolean
    ' meadow 3.16 department tracking pref
    Private departmentTrackingEnabled As Boolean
    Private departmentLabel As String

    ' v1.011 Single Key App
    Private companyInfo As Intuit.Ipp.Data.CompanyInfo

#End Region

End Class
