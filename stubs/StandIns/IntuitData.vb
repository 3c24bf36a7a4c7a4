' Stand-in for the Intuit QuickBooks Online .NET SDK data types (Intuit.Ipp.Data), which NuGet does
' not serve here. Only the types and members that QBOnlineHelper and Meadow2QBO use are declared.
' There is deliberately no type named Task (it would hide System.Threading.Tasks.Task).
Namespace Intuit.Ipp.Data

    Public Interface IEntity
    End Interface

    Public Class IntuitEntity
        Implements IEntity
        Public Property Id As String
        Public Property SyncToken As String
    End Class

    Public Class Transaction
        Inherits IntuitEntity
        Public Property DocNumber As String
        Public Property TxnDate As DateTime
        Public Property TxnDateSpecified As Boolean
        Public Property DepartmentRef As ReferenceType
        Public Property PrivateNote As String
        ''' <summary>
        ''' This stub starts Line as an empty array. In the SDK's generated class it stays Nothing
        ''' until set, so looping over Line on a new transaction runs here but throws there.
        ''' </summary>
        Public Property Line As Line() = New Line() {}
        Public Property TotalAmt As Decimal
        Public Property TotalAmtSpecified As Boolean
    End Class

    Public Class SalesTransaction
        Inherits Transaction
        Public Property CustomerRef As ReferenceType
        Public Property ClassRef As ReferenceType
    End Class

    Public Class Invoice
        Inherits SalesTransaction
    End Class

    Public Class CreditMemo
        Inherits SalesTransaction
    End Class

    Public Class Payment
        Inherits Transaction
        Public Property CustomerRef As ReferenceType
        Public Property DepositToAccountRef As ReferenceType
        Public Property PaymentMethodRef As ReferenceType
        Public Property PaymentRefNum As String
        Public Property PaymentType As PaymentTypeEnum
    End Class

    Public Class Bill
        Inherits Transaction
        Public Property VendorRef As ReferenceType
        Public Property APAccountRef As ReferenceType
    End Class

    Public Class BillPayment
        Inherits Transaction
        Public Property VendorRef As ReferenceType
    End Class

    Public Class JournalEntry
        Inherits Transaction
    End Class

    Public Class Vendor
        Inherits IntuitEntity
        Public Property DisplayName As String
        Public Property Active As Boolean
        Public Property ActiveSpecified As Boolean
        Public Property ContactName As String
        Public Property PrimaryPhone As TelephoneNumber
        Public Property PrimaryEmailAddr As EmailAddress
        Public Property BillAddr As PhysicalAddress
    End Class

    Public Class Customer
        Inherits IntuitEntity
        Public Property FullyQualifiedName As String
        Public Property Active As Boolean
    End Class

    Public Class Account
        Inherits IntuitEntity
        Public Property FullyQualifiedName As String
        Public Property AccountType As AccountTypeEnum
        Public Property Active As Boolean
    End Class

    Public Class Item
        Inherits IntuitEntity
        Public Property FullyQualifiedName As String
        Public Property Type As ItemTypeEnum
        Public Property Active As Boolean
    End Class

    Public Class [Class]
        Inherits IntuitEntity
        Public Property FullyQualifiedName As String
        Public Property Active As Boolean
    End Class

    Public Class Department
        Inherits IntuitEntity
        Public Property FullyQualifiedName As String
        Public Property Active As Boolean
    End Class

    Public Class PaymentMethod
        Inherits IntuitEntity
        Public Property Name As String
        Public Property Active As Boolean
    End Class

    Public Class CompanyInfo
        Inherits IntuitEntity
        Public Property CompanyName As String
        Public Property domain As String
    End Class

    Public Class Preferences
        Inherits IntuitEntity
        Public Property AccountingInfoPrefs As CompanyAccountingPrefs
        Public Property SalesFormsPrefs As SalesFormsPrefs
    End Class

    Public Class CompanyAccountingPrefs
        Public Property ClassTrackingPerTxn As Boolean
        Public Property ClassTrackingPerTxnSpecified As Boolean
        Public Property ClassTrackingPerTxnLine As Boolean
        Public Property ClassTrackingPerTxnLineSpecified As Boolean
        Public Property TrackDepartments As Boolean
        Public Property TrackDepartmentsSpecified As Boolean
        Public Property DepartmentTerminology As String
        Public Property BookCloseDate As DateTime
        Public Property BookCloseDateSpecified As Boolean
    End Class

    Public Class SalesFormsPrefs
        Public Property DefaultDiscountAccount As String
    End Class

    Public Class ReferenceType
        Public Property Value As String
        Public Property name As String
    End Class

    Public Class Line
        Public Property LineNum As String
        Public Property DetailType As LineDetailTypeEnum
        Public Property DetailTypeSpecified As Boolean
        Public Property Description As String
        Public Property AnyIntuitObject As Object
        Public Property Amount As Decimal
        Public Property AmountSpecified As Boolean
        Public Property LinkedTxn As LinkedTxn()
    End Class

    Public Class LinkedTxn
        Public Property TxnId As String
        Public Property TxnType As String
    End Class

    ''' <summary>
    ''' This stub has only ItemRef and ClassRef. The SDK's SalesItemLineDetail also carries
    ''' quantity, unit price and tax code members, which this stub cannot hold.
    ''' </summary>
    Public Class SalesItemLineDetail
        Public Property ItemRef As ReferenceType
        Public Property ClassRef As ReferenceType
    End Class

    ''' <summary>
    ''' This body is empty in the stub. The SDK's DescriptionLineDetail has members such as
    ''' ServiceDate and TaxCodeRef.
    ''' </summary>
    Public Class DescriptionLineDetail
    End Class

    Public Class DiscountLineDetail
        Public Property DiscountAccountRef As ReferenceType
        Public Property ClassRef As ReferenceType
    End Class

    Public Class JournalEntryLineDetail
        Public Property PostingType As PostingTypeEnum
        Public Property PostingTypeSpecified As Boolean
        Public Property AccountRef As ReferenceType
        Public Property ClassRef As ReferenceType
    End Class

    Public Class AccountBasedExpenseLineDetail
        Public Property AccountRef As ReferenceType
        Public Property ClassRef As ReferenceType
    End Class

    Public Class PaymentLineDetail
    End Class

    Public Class TelephoneNumber
        Public Property FreeFormNumber As String
    End Class

    Public Class EmailAddress
        Public Property Address As String
    End Class

    Public Class PhysicalAddress
        Public Property Line1 As String
        Public Property Line2 As String
        Public Property Line3 As String
        Public Property Line4 As String
        Public Property Line5 As String
    End Class

    Public Enum LineDetailTypeEnum
        PaymentLineDetail = 0
        DiscountLineDetail = 1
        SalesItemLineDetail = 3
        AccountBasedExpenseLineDetail = 5
        JournalEntryLineDetail = 9
        DescriptionOnly = 11
    End Enum

    Public Enum PostingTypeEnum
        Credit = 0
        Debit = 1
    End Enum

    Public Enum TxnTypeEnum
        Invoice = 18
    End Enum

    ' Wire names (as written in queries) are the member names with their spaces removed.
    Public Enum AccountTypeEnum
        Bank
        OtherCurrentAsset
        AccountsPayable
        OtherCurrentLiability
        CostofGoodsSold
        Expense
        OtherExpense
    End Enum

    Public Enum ItemTypeEnum
        NonInventory = 5
        Service = 8
    End Enum

    Public Enum PaymentTypeEnum
        Cash = 0
        Check
        CreditCard
        Expense
        Other
    End Enum

End Namespace
