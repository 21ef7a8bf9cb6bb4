/*
 * Links one user to one project as a staff member, with workspace strings, level, default, service
 * and status codes, audit dates and rule text. No property has an initial value, so unassigned
 * strings read as null, numbers as 0 and dates as DateTime.MinValue.
 */
using System;

namespace ctxCore.Models
{
  public  class ctxProjectStaffUser
    {
        public virtual string ProjectId { get; set; }
        public virtual string UserRef { get; set; }
        public virtual int MainId { get; set; }
        public virtual string Email { get; set; }

        /// <summary>
        /// Each workspace list is held as a single string, and nothing here splits it.
        /// </summary>
        public virtual string ToolWorkspaces { get; set; }
        public virtual string PnPWorkspaces { get; set; }

        public virtual int LocalStaffId { get; set; }
        public virtual int ctLevel { get; set; }
        public virtual int defOpId { get; set; }
        public virtual string StaffGroup { get; set; }
        public virtual int ServiceId { get; set; }
        public virtual int ctStatus { get; set; }
        public virtual string ctReason { get; set; }

        public virtual DateTime LastEdit { get; set; }
        public virtual DateTime DateCreated { get; set; }
        public virtual string ctRules { get; set; }
        public virtual string ctStaff { get; set; }
        public virtual string UserName { get; set; }
    }
}
