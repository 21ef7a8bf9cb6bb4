/*
 * Carries one customer account: its reference and name, contact and address text, phone and email
 * fields, default department and nominal strings, and numeric company, person and place ids. It
 * also has two int status fields and title, forename and surname. Every property is virtual, so a
 * subclass can override any of them.
 */
namespace ctxCore.CtxModels
{
 public class ctxCustomer
    {
        public virtual string AccRef { get; set; }
        public virtual string AccName { get; set; }
        public virtual string ContactName { get; set; }
        public virtual string PostalAddress { get; set; }
        /// <summary>
        /// Address1 to Address5 sit beside PostalAddress and PostCode, and nothing here derives one
        /// from the others, so each has to be set on its own.
        /// </summary>
        public virtual string Address1 { get; set; }
        public virtual string Address2 { get; set; }
        public virtual string Address3 { get; set; }
        public virtual string Address4 { get; set; }
        public virtual string Address5 { get; set; }
        public virtual string Telephone { get; set; }
        public virtual string Email { get; set; }
        public virtual string Mobile { get; set; }
        public virtual string Fax { get; set; }
        public virtual string PostCode { get; set; }
        public virtual string DefDept { get; set; }
        public virtual string DefNominal { get; set; }
        public virtual long CompanyId { get; set; }
        public virtual long PersonId { get; set; }
        public virtual long PlaceId { get; set; }
        public virtual int SyncStatus { get; set; }
        public virtual int ctStatus { get; set; }
        public virtual string LinkedRef { get; set; }
        public virtual string Title { get; set; }
        public virtual string Forename { get; set; }
        public virtual string Surname { get; set; }



    }
}
