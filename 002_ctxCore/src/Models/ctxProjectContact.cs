/*
 * Holds a project's details and its contacts: ctxProjectDetails carries address lines, an admin
 * email and database location strings, plus a list of ctxProjectContact entries. Every string
 * property starts as an empty string rather than null, but Contacts starts null, so code must
 * check it before iterating.
 */
using System.Collections.Generic;

namespace ctxCore.Models
{
  public  class ctxProjectContact
    {
        /// <summary>
        /// Id is set to 0 explicitly, which is also the default for a long.
        /// </summary>
        public virtual long Id { get; set; } = 0;
        public virtual string ProjectId { get; set; } = "";
        public virtual string ContactName { get; set; } = "";
        public virtual string Phone { get; set; } = "";
        public virtual string Phone1 { get; set; } = "";
        public virtual string Email { get; set; } = "";
        public virtual string Tags { get; set; } = "";
        public virtual string ProjectName { get; set; } = "";
        public virtual string ContactType { get; set; } = "";
        public virtual string CtId { get; set; } = "";
    }
    public class ctxProjectDetails
    {
        public virtual List<ctxProjectContact> Contacts { get; set; }

        public virtual string ProjectName { get; set; } = "";
        public virtual string ProjectId { get; set; } = "";
        public virtual string MainPhone { get; set; } = "";
        public virtual string AddLine1 { get; set; } = "";
        public virtual string AddLine2 { get; set; } = "";
        public virtual string Town { get; set; } = "";
        public virtual string County { get; set; } = "";
        public virtual string PostCode { get; set; } = "";
        public virtual string Country { get; set; } = "";

        public virtual string CtId { get; set; } = "";
        public virtual string AdminEmail { get; set; } = "";
        public virtual string ServerName { get; set; } = "";
        /// <summary>
        /// ServerName and DbName are plain strings; nothing here builds or checks a connection from
        /// them.
        /// </summary>
        public virtual string DbName { get; set; } = "";
        public virtual string LocalConfig { get; set; } = "";
    }
}
