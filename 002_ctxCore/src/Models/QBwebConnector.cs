using System;
using System.Collections.Generic;

namespace ctxCore.Models {
    // this could be thought of as a project user
    public class ProjectUser {
        public virtual string UserRef { get; set; }
        public virtual string RoleRef { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string ProjectName { get; set; }
        /// <summary>
        /// Carries a full connection string for the project database, so this object should not be
        /// sent to clients as it stands.
        /// </summary>
        public virtual string ProjectConnectionString { get; set; }
        public virtual string DbName { get; set; }
        public virtual string CurrentIP { get; set; }
        public virtual string AdminEmail { get; set; }
        public virtual string UserName { get; set; }
        public virtual string Email { get; set; }
        public virtual string ActivationKey { get; set; }
        public virtual bool IsDemo { get; set; }
        public virtual bool IsActivation { get; set; }
        public virtual DateTime AccountExpiry { get; set; }
        public virtual UserGeneralProfile GeneralProfile { get; set; }
        public virtual UserAppProfile AppProfile { get; set; }

    }

    public class GeneralProjectUser {
        // user ref - in the case of qbo this is the qbo sync token
        public virtual string UserRef { get; set; }
        // project id
        public virtual string ProjectId { get; set; }
        // project name
        public virtual string ProjectName { get; set; }
        // user name - in the case of qbo this is the qbo id
        public virtual string UserName { get; set; }
        // email address
        public virtual string Email { get; set; }
        // staff record id
        public virtual long ctxStaffId { get; set; }
        // staff level
        public virtual long ctxStaffLevel { get; set; }
        // staff group id
        public virtual string ctxStaffGroup { get; set; }
        // person record id
        public virtual long ctxPersonId { get; set; }
        // driver record id
        public virtual long ctxDriverId { get; set; }
        // passenger assistant id
        public virtual long ctxPAId { get; set; }
        // default theme
        public virtual string DefTheme { get; set; }
        /// <summary>
        /// These four colour names mirror the same fields on UserGeneralProfile.
        /// </summary>
        public virtual string WarningColorName { get; set; }
        public virtual string InfoColorName { get; set; }
        public virtual string GoodColorName { get; set; }
        public virtual string SpecialColorName { get; set; }
    }

    //currently need for connecting to QBO instances
    public class QBOConfig {
        public string ClientId { get; set; }
        public string ClientSecret { get; set; }
        public string AppEnviroment { get; set; }
        public string CompanyURL { get; set; }
        public string RedirectURL { get; set; }
    }
    /// <summary>
    /// ParamList starts null; the string fields start empty so they can be compared without null
    /// checks.
    /// </summary>
    public class ProcRunner { 
        public List<SimpleParam> ParamList { get; set; }
        public string ResultType { get; set; } = string.Empty;
        public string TBName { get; set; } = string.Empty;
        public string ProcName { get; set; } = string.Empty;
    }
    public class SimpleParam {
        public string ParamName { get; set; }
        public string ParamType { get; set; }
        /// <summary>
        /// ParamValue is an object so one list can carry parameters of mixed types; ParamType names
        /// the intended type as text.
        /// </summary>
        public object ParamValue { get; set; }
        /// <summary>
        /// When true the value is expected back from the procedure rather than only sent to it.
        /// </summary>
        public bool OutputParam { get; set; }
    }
}
