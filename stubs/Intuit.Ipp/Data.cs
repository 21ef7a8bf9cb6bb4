// Stands in for the Intuit QuickBooks Online SDK's entity classes (Intuit.Ipp.Data): the
// entities and members the program sets and reads, sent as the QuickBooks Online REST API's JSON.
using System;
using Newtonsoft.Json;

namespace Intuit.Ipp.Data
{
    /// <summary>
    /// These are plain Json.NET classes whose property names are the JSON names, except
    /// ReferenceType's lower-case pair and Line's detail, which is sent under SalesItemLineDetail.
    /// </summary>
    public abstract class IntuitEntity
    {
        public string Id { get; set; }
    }

    public class ReferenceType
    {
        [JsonProperty("value")] public string Value { get; set; }
        [JsonProperty("name")] public string Name { get; set; }
    }

    public class EmailAddress
    {
        public string Address { get; set; }
        public bool Default { get; set; }
    }

    public class PhysicalAddress
    {
        public string Line1 { get; set; }
        public string Line2 { get; set; }
        public string Line5 { get; set; }
        public string City { get; set; }
        public string CountrySubDivisionCode { get; set; }
        public string PostalCode { get; set; }
    }

    public class TelephoneNumber
    {
        public string FreeFormNumber { get; set; }
    }

    public class CompanyInfo : IntuitEntity
    {
        public string CompanyName { get; set; }
    }

    public class Term : IntuitEntity
    {
        public string Name { get; set; }
    }

    public class Class : IntuitEntity
    {
        public string Name { get; set; }
    }

    public class TaxCode : IntuitEntity
    {
        public string Name { get; set; }
    }

    public enum ItemTypeEnum { Service, OtherCharge }

    public class Item : IntuitEntity
    {
        public string Name { get; set; }
        public ReferenceType IncomeAccountRef { get; set; }
        public ItemTypeEnum Type { get; set; }
        /// <summary>
        /// The Specified flags take no part in serializing, so Type, Amount, TaxInclusiveAmt,
        /// DetailType and TxnDate are always sent, unlike the real SDK, which sends such a value
        /// only when its flag is true.
        /// </summary>
        [JsonIgnore] public bool TypeSpecified { get; set; }
    }

    public class Customer : IntuitEntity
    {
        public string DisplayName { get; set; }
        public string CompanyName { get; set; }
        public string FullyQualifiedName { get; set; }
        public string Title { get; set; }
        public string GivenName { get; set; }
        public string FamilyName { get; set; }
        public bool Organization { get; set; }
        public string ContactName { get; set; }
        public EmailAddress PrimaryEmailAddr { get; set; }
        public PhysicalAddress BillAddr { get; set; }
        public TelephoneNumber PrimaryPhone { get; set; }
        public TelephoneNumber AlternatePhone { get; set; }
        public ReferenceType SalesTermRef { get; set; }
    }

    public enum LineDetailTypeEnum { SalesItemLineDetail }

    public class SalesItemLineDetail
    {
        public ReferenceType ItemRef { get; set; }
        public ReferenceType ClassRef { get; set; }
        public ReferenceType TaxCodeRef { get; set; }
        public ReferenceType TaxClassificationRef { get; set; }
        public decimal TaxInclusiveAmt { get; set; }
        [JsonIgnore] public bool TaxInclusiveAmtSpecified { get; set; }
    }

    public class Line
    {
        public string Id { get; set; }
        public string Description { get; set; }
        public decimal Amount { get; set; }
        [JsonIgnore] public bool AmountSpecified { get; set; }
        public LineDetailTypeEnum DetailType { get; set; }
        [JsonIgnore] public bool DetailTypeSpecified { get; set; }
        /// <summary>The line's detail; sent under its type's name, as the REST API has it.</summary>
        [JsonIgnore] public object AnyIntuitObject { get; set; }
        [JsonProperty] SalesItemLineDetail SalesItemLineDetail
        {
            get => AnyIntuitObject as SalesItemLineDetail;
            set => AnyIntuitObject = value;
        }
    }

    public abstract class Transaction : IntuitEntity
    {
        public DateTime TxnDate { get; set; }
        [JsonIgnore] public bool TxnDateSpecified { get; set; }
        public ReferenceType CustomerRef { get; set; }
        public ReferenceType SalesTermRef { get; set; }
        public Line[] Line { get; set; }
    }

    public class Invoice : Transaction { }

    public class CreditMemo : Transaction { }
}
