/*
 * Describes one user's membership in a project: role and user references, a set of long ids that
 * each tie the user to a different role record, a mailing-list flag, an email, activation and
 * audit data, and the project's database location. Nothing is initialised, so unset strings are
 * null.
 */
using System;

namespace ctxCore.Models
{
    public class ctxProjectUser
    {
        public virtual string RoleRef { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string UserRef { get; set; }

        public virtual string IxrolorRole { get; set; }

        /// <summary>
        /// Each of these ids is a plain long defaulting to 0; nothing here requires that only one
        /// of them is set.
        /// </summary>
        public virtual long ctxStaffId { get; set; }
        public virtual long ctxStaffLevel { get; set; }
        public virtual string ctxStaffGroup { get; set; }
        public virtual long ctxPersonId { get; set; }
        public virtual long ctxDriverId { get; set; }
        public virtual long ctxPAId { get; set; }
        public virtual long ctxPassUserId { get; set; }
        public virtual long ctxOrgUserId { get; set; }
        public virtual bool MailingList { get; set; }
        public virtual string Email { get; set; }
        public virtual string ActivatedId { get; set; }
        /// <summary>
        /// DateActivated, DateCreated, LastEdit and LastLogIn read as DateTime.MinValue until they
        /// are assigned.
        /// </summary>
        public virtual DateTime DateActivated { get; set; }
        public virtual DateTime DateCreated { get; set; }
        public virtual DateTime LastEdit { get; set; }
        public virtual string CreatedBy { get; set; }
        public virtual string EditedBy { get; set; }
        public virtual string CtId { get; set; }
        public virtual string ProjectName { get; set; }
        public virtual string DbName { get; set; }
        public virtual string ServerName { get; set; }
        public virtual DateTime LastLogIn { get; set; }
        public virtual string UserName { get; set; }
        public virtual string ApiUser { get; set; }
    }
}
