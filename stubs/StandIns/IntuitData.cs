// Stand-in for the Intuit QuickBooks Online .NET SDK data types (Intuit.Ipp.Data), which NuGet does
// not serve here. Only the types and members that QBOnlineHelper and Meadow2QBO use are declared.
// There is deliberately no type named Task (it would hide System.Threading.Tasks.Task).
using System;

namespace Intuit.Ipp.Data
{
    public interface IEntity { }

    public class IntuitEntity : IEntity
    {
        public string Id { get; set; }
        public string SyncToken { get; set; }
    }

    public class Transaction : IntuitEntity
    {
        public string DocNumber { get; set; }
        public DateTime TxnDate { get; set; }
        public bool TxnDateSpecified { get; set; }
        public ReferenceType DepartmentRef { get; set; }
        public string PrivateNote { get; set; }
        public Line[] Line { get; set; } = new Line[0];
        public decimal TotalAmt { get; set; }
        public bool TotalAmtSpecified { get; set; }
    }

    public class SalesTransaction : Transaction
    {
        public ReferenceType CustomerRef { get; set; }
        public ReferenceType ClassRef { get; set; }
    }

    public class Invoice : SalesTransaction { }
    public class CreditMemo : SalesTransaction { }

    public class Payment : Transaction
    {
        public ReferenceType CustomerRef { get; set; }
        public ReferenceType DepositToAccountRef { get; set; }
        public ReferenceType PaymentMethodRef { get; set; }
        public string PaymentRefNum { get; set; }
        public PaymentTypeEnum PaymentType { get; set; }
    }

    public class Bill : Transaction
    {
        public ReferenceType VendorRef { get; set; }
        public ReferenceType APAccountRef { get; set; }
    }

    public class BillPayment : Transaction
    {
        public ReferenceType VendorRef { get; set; }
    }

    public class JournalEntry : Transaction { }

    public class Vendor : IntuitEntity
    {
        public string DisplayName { get; set; }
        public bool Active { get; set; }
        public bool ActiveSpecified { get; set; }
        public string ContactName { get; set; }
        public TelephoneNumber PrimaryPhone { get; set; }
        public EmailAddress PrimaryEmailAddr { get; set; }
        public PhysicalAddress BillAddr { get; set; }
    }

    public class Customer : IntuitEntity
    {
        public string FullyQualifiedName { get; set; }
        public bool Active { get; set; }
    }

    public class Account : IntuitEntity
    {
        public string FullyQualifiedName { get; set; }
        public AccountTypeEnum AccountType { get; set; }
        public bool Active { get; set; }
    }

    public class Item : IntuitEntity
    {
        public string FullyQualifiedName { get; set; }
        public ItemTypeEnum Type { get; set; }
        public bool Active { get; set; }
    }

    public class Class : IntuitEntity
    {
        public string FullyQualifiedName { get; set; }
        public bool Active { get; set; }
    }

    public class Department : IntuitEntity
    {
        public string FullyQualifiedName { get; set; }
        public bool Active { get; set; }
    }

    public class PaymentMethod : IntuitEntity
    {
        public string Name { get; set; }
        public bool Active { get; set; }
    }

    public class CompanyInfo : IntuitEntity
    {
        public string CompanyName { get; set; }
        public string domain { get; set; }
    }

    public class Preferences : IntuitEntity
    {
        public CompanyAccountingPrefs AccountingInfoPrefs { get; set; }
        public SalesFormsPrefs SalesFormsPrefs { get; set; }
    }

    public class CompanyAccountingPrefs
    {
        public bool ClassTrackingPerTxn { get; set; }
        public bool ClassTrackingPerTxnSpecified { get; set; }
        public bool ClassTrackingPerTxnLine { get; set; }
        public bool ClassTrackingPerTxnLineSpecified { get; set; }
        public bool TrackDepartments { get; set; }
        public bool TrackDepartmentsSpecified { get; set; }
        public string DepartmentTerminology { get; set; }
        public DateTime BookCloseDate { get; set; }
        public bool BookCloseDateSpecified { get; set; }
    }

    public class SalesFormsPrefs
    {
        public string DefaultDiscountAccount { get; set; }
    }

    public class ReferenceType
    {
        public string Value { get; set; }
        public string name { get; set; }
    }

    public class Line
    {
        public string LineNum { get; set; }
        public LineDetailTypeEnum DetailType { get; set; }
        public bool DetailTypeSpecified { get; set; }
        public string Description { get; set; }
        public object AnyIntuitObject { get; set; }
        public decimal Amount { get; set; }
        public bool AmountSpecified { get; set; }
        public LinkedTxn[] LinkedTxn { get; set; }
    }

    public class LinkedTxn
    {
        public string TxnId { get; set; }
        public string TxnType { get; set; }
    }

    public class SalesItemLineDetail
    {
        public ReferenceType ItemRef { get; set; }
        public ReferenceType ClassRef { get; set; }
    }

    public class DescriptionLineDetail { }

    public class DiscountLineDetail
    {
        public ReferenceType DiscountAccountRef { get; set; }
        public ReferenceType ClassRef { get; set; }
    }

    public class JournalEntryLineDetail
    {
        public PostingTypeEnum PostingType { get; set; }
        public bool PostingTypeSpecified { get; set; }
        public ReferenceType AccountRef { get; set; }
        public ReferenceType ClassRef { get; set; }
    }

    public class AccountBasedExpenseLineDetail
    {
        public ReferenceType AccountRef { get; set; }
        public ReferenceType ClassRef { get; set; }
    }

    public class PaymentLineDetail { }

    public class TelephoneNumber { public string FreeFormNumber { get; set; } }
    public class EmailAddress { public string Address { get; set; } }

    public class PhysicalAddress
    {
        public string Line1 { get; set; }
        public string Line2 { get; set; }
        public string Line3 { get; set; }
        public string Line4 { get; set; }
        public string Line5 { get; set; }
    }

    public enum LineDetailTypeEnum
    {
        PaymentLineDetail = 0, DiscountLineDetail = 1, SalesItemLineDetail = 3,
        AccountBasedExpenseLineDetail = 5, JournalEntryLineDetail = 9, DescriptionOnly = 11
    }

    public enum PostingTypeEnum { Credit = 0, Debit = 1 }

    public enum TxnTypeEnum { Invoice = 18 }

    // Wire names (as written in queries) are the member names with their spaces removed.
    public enum AccountTypeEnum
    {
        Bank, OtherCurrentAsset, AccountsPayable, OtherCurrentLiability, CostofGoodsSold, Expense, OtherExpense
    }

    public enum ItemTypeEnum { NonInventory = 5, Service = 8 }

    public enum PaymentTypeEnum { Cash = 0, Check, CreditCard, Expense, Other }
}

namespace Intuit.Ipp.Exception { }
namespace Intuit.Ipp.LinqExtender { }
