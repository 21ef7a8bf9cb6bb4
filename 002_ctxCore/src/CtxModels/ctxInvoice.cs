/*
 * Holds one invoice header: numbering, customer account, dates, status ints, gross, VAT and net
 * totals, order numbers, batch data, its lines and a ctxCustomer reference.
 */
using System;
using System.Collections.Generic;

namespace ctxCore.CtxModels
{
    public class ctxInvoice
    {
        public virtual long InvoiceNumber { get; set; }
        public virtual long InvoiceKey { get; set; }
        public virtual long CompanyId { get; set; }
        public virtual string CompanyName { get; set; }
        public virtual string AccRef { get; set; }
        public virtual string AccName { get; set; }
        public virtual string InvoiceRef { get; set; }
        public virtual DateTime InvoiceDate { get; set; }
        public virtual int InvoiceType { get; set; }
        public virtual int InvoiceStatus { get; set; }
        public virtual int ctStatus { get; set; }
        public virtual DateTime LastEdit { get; set; }
        public virtual DateTime DateCreated { get; set; }
        public virtual string CtId { get; set; }
        public virtual string ctStaff { get; set; }
        public virtual string ctReason { get; set; }
        /// <summary>
        /// The three totals are stored values; nothing here sums them from Lines, so they agree
        /// with the lines only if the caller keeps them so.
        /// </summary>
        public virtual double InvoiceGross { get; set; }
        public virtual double InvoiceVat { get; set; }
        public virtual double InvoiceNet { get; set; }
        public virtual string OrderNumber { get; set; }
        public virtual string CustomerOrderNumber { get; set; }
        /// <summary>
        /// Lines and Customer are null until assigned, and any date field left unset holds
        /// DateTime.MinValue.
        /// </summary>
        public virtual List<ctxInvoiceLine> Lines { get; set; }
        public virtual ctxCustomer Customer {get;set;}
        public virtual long Batch { get; set; }
        public virtual DateTime BatchDate { get; set; }

    }
}
