/*
 * Holds one contact's name, phone, mobile, email and postal text, along with a record id, a user
 * id and a user type string. Every property is virtual and starts as null or 0.
 */
namespace ctxCore.CtxModels
{
  public class ctxContactItem
    {
        public virtual string ctName { get; set; }
        public virtual string ContactName { get; set; }
        public virtual string Phones { get; set; }
        public virtual string Mobile { get; set; }
        public virtual string EmailAddress { get; set; }
        public virtual string PostalAddress { get; set; }
        public virtual long RecordId { get; set; }
        public virtual long UserId { get; set; }
        public virtual string UserType { get; set; }


    }
}
