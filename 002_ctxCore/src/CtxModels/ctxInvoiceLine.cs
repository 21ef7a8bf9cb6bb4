/*
 * Holds one invoice line: account, nominal, department and VAT text, a quantity with gross, VAT
 * and net amounts, status and date fields, three external link numbers, and InvoiceNumber and
 * InvoiceKey fields like those on ctxInvoice.
 */
using System;

namespace ctxCore.CtxModels
{
    public class ctxInvoiceLine
    {
        /// <summary>
        /// ctLineType is text and LineType below is an int; they are separate fields and nothing
        /// here keeps them consistent.
        /// </summary>
        public virtual string ctLineType { get; set; }
        public virtual string Details { get; set; }
        public virtual string AccRef { get; set; }
        public virtual string Nominal { get; set; }
        public virtual string Department { get; set; }
        public virtual string Objective { get; set; }
        public virtual string Subjective { get; set; }
        public virtual string VatDesc { get; set; }
        public virtual string Ref { get; set; }
        public virtual string CtId { get; set; }
        public virtual string ctStaff { get; set; }
        public virtual string ctReason { get; set; }
        public virtual string CustName { get; set; }
        public virtual string InvoiceGroup { get; set; }
        public virtual string CompanyName { get; set; }
        public virtual string OrderNumber { get; set; }
        public virtual string CustomerOrderNumber { get; set; }

        public virtual long CompanyId { get; set; }
        public virtual long UserId { get; set; }
        public virtual int LineIndex { get; set; }
        public virtual int ItemStatus { get; set; }
        public virtual DateTime LineDate { get; set; }
        public virtual int ctStatus { get; set; }
        public virtual DateTime LastEdit { get; set; }
        public virtual DateTime DateCreated { get; set; }
        public virtual long ExternalLink1 { get; set; }
        public virtual long ExternalLink2 { get; set; }
        public virtual long ExternalLink3 { get; set; }
        /// <summary>
        /// VatRate, Quantity, Gross, Vat and Net are independent doubles; none is computed from the
        /// others here, and Quantity may hold a fractional amount.
        /// </summary>
        public virtual double VatRate { get; set; }
        public virtual double Quantity { get; set; }
        public virtual double Gross { get; set; }
        public virtual double Vat { get; set; }
        public virtual double Net { get; set; }
        /// <summary>
        /// These share names and types with the fields on ctxInvoice. ctxInvoice.Lines holds lines,
        /// but no field here refers back to an invoice object.
        /// </summary>
        public virtual long InvoiceNumber { get; set; }
        public virtual long InvoiceKey { get; set; }
        public virtual int LineType { get; set; }
        public virtual long LineId { get; set; }

    }
}
