/*
 * Flat record pairing one user's email and display name with a project; every string starts null.
 */
namespace ctxCore
{
    public class ctxMailingListUser
    {
        public virtual string ProjectId { get; set; }
        public virtual string ProjectName { get; set; }
        public virtual string UserRef { get; set; }
        public virtual string Email { get; set; }
        public virtual string DisplayName { get; set; }
    }
}
