/*
 * Hold a user's display preferences, the per-app identifiers of a user within a project, and a
 * string-only profile record for each app. No type here has logic or defaults, so every string
 * starts null and every number starts at 0.
 */
namespace ctxCore.Models {
    public class UserGeneralProfile {
        public virtual string UserRef { get; set; }
        public virtual string DefTheme { get; set; }
        public virtual string WarningColorName { get; set; }
        public virtual string InfoColorName { get; set; }
        public virtual string GoodColorName { get; set; }
        public virtual string SpecialColorName { get; set; }
        public virtual string VehWorkspaceColorName { get; set; }
        public virtual string SchedWorkspaceColorName { get; set; }
        public virtual string CarWorkspaceColorName { get; set; }
        public virtual string DiaryWorkspaceColorName { get; set; }
        /// <summary>
        /// DefFontSize defaults to 0 when it is not set.
        /// </summary>
        public virtual int DefFontSize { get; set; }
        public virtual string DefaultCTXDashboard { get; set; }
        /// <summary>
        /// These options are kept as single strings, and nothing in this class parses them.
        /// </summary>
        public virtual string QuickMenuOptions { get; set; }
        public virtual string AssortedOptions { get; set; }
    }
    public class UserAppProfile {
        public virtual string UserRef { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual bool IsIxrolor { get; set; }
        /// <summary>
        /// Most apps appear here as a pair: a long value and a matching Id field, for example
        /// ctxGoDrive with ctxGoDriverId, and VehChkDriver with VehChkDriverId.
        /// </summary>
        public virtual long CTXDesktop { get; set; }
        public virtual long CTXDesktopStaffId { get; set; }
        public virtual string CTXDesktopToolWorkspaces { get; set; }
        public virtual string CTXDesktopPnPWorkspaces { get; set; }
        public virtual long ctxGoDrive { get; set; }
        public virtual long ctxGoDriverId { get; set; }
        public virtual long ctxLiveAdmin { get; set; }
        public virtual long ctxLiveAdminId { get; set; }
        public virtual long ctxLivePassengerUser { get; set; }
        public virtual long ctxLivePassengerUserId { get; set; }
        public virtual long ctxLiveOrgUser { get; set; }
        public virtual long ctxLiveOrgUserId { get; set; }
        public virtual long ctxLiveInspector { get; set; }
        public virtual long ctxLiveInspectorId { get; set; }
        public virtual long ctxLivePA { get; set; }
        public virtual long ctxLivePAId { get; set; }
        public virtual long VehChkAdmin { get; set; }
        public virtual long VehChkAdminId { get; set; }
        public virtual long VehChkDriver { get; set; }
        public virtual long VehChkDriverId { get; set; }
        /// <summary>
        /// valroLia has no matching Id field, unlike the other apps.
        /// </summary>
        public virtual long valroLia { get; set; }
    }
    /// <summary>
    /// this is the primary application settings item for retrieving user profiles for ctx based logins
    /// - last updated August 2019
    /// </summary>
    public class ctxUsersAppProfile {
        public virtual string UserRef { get; set; }
        public virtual string App { get; set; }
        /// <summary>
        /// Platforms, Roles and Projects each hold a single string; this class does not split them
        /// into lists.
        /// </summary>
        public virtual string Platforms { get; set; }
        public virtual string AppProfile { get; set; }
        public virtual string Roles { get; set; }
        public virtual string Projects { get; set; }
    }
}
