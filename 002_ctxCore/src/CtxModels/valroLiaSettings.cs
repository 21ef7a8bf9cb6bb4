/*
 * Holds one company's invoicing settings: an accounts application number, a last-day-of-month
 * flag, company id, name and path, invoice, credit and batch counters, a description mode, a rules
 * string and a list of strings.
 */
using System.Collections.Generic;

namespace ctxCore.CtxModels
{
   public class valroLiaSettings
    {
        public virtual int AccountsApplication { get; set; }
        public virtual bool LastDayOfMonth { get; set; }
        public virtual long CompanyId { get; set; }
        public virtual string CompanyName { get; set; }
        public virtual long InvCounter { get; set; }
        public virtual long CredCounter { get; set; }
        public virtual long BatchCounter { get; set; }
        public virtual int DescMode { get; set; }
        public virtual string CtRules { get; set; }
        public virtual string CompanyPath { get; set; }
        public virtual List<string> BuildInvoices { get; set; }

    }
}
