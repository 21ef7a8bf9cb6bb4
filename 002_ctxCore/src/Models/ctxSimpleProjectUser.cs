/*
 * A reduced view of a project user: project and user references, email and display name, four role
 * ids, an activation date and an online flag. Nothing is initialised, so unset strings read as
 * null and ids as zero.
 */
using System;

namespace ctxCore.Models
{
   public class ctxSimpleProjectUser
    {
        public virtual string ProjectId { get; set; }
        public virtual string ProjectName { get; set; }
        public virtual string UserRef { get; set; }

        public virtual string Email { get; set; }
        public virtual string DisplayName { get; set; }
        #region StaffDetails

        public virtual long ctxStaffId { get; set; }
        public virtual long ctxDriverId { get; set; }
        public virtual long ctxPAId { get; set; }
        public virtual long ctxPersonId { get; set; }

        #endregion StaffDetails

        #region MiscFields
        public virtual DateTime DateActivated { get; set; }
        public virtual Boolean IsOnline { get; set; }

        #endregion MiscFields
    }
}
