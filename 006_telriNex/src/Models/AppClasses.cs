/*
 * Declares data shapes with no logic of their own: a workspace contract that hands out SQL text
 * for procedures, functions and views plus field-check records, and property bags for system info,
 * services, preferences and settings.
 */
using ctxCore.CtxModels;
using static ctxCore.CtxModels.ctxConstants;
using System.Collections.Generic;

namespace telriNex.Models
{
    public interface galretiaSQLWorkspace
    {
        string SQLWorkspaceName { get; set; }
        List<string> GetProcsSQLList();
        List<string> GetFunctionsSQLList();
        List<string> GetViewSQLList();
        /// <summary>
        /// Field checks come back as MissingFieldItem records, each pairing a field and table name
        /// with an alter-table SQL string.
        /// </summary>
        List<MissingFieldItem> GetFieldChecks();
    }

    public class MissingFieldItem
    {
        /// <summary>
        /// String members default to empty, so a fresh instance yields "" rather than null.
        /// </summary>
        public string FieldName { get; set; } = "";
        public string TableName { get; set; } = "";
        public string AlterTableSQL { get; set; } = "";
    }

    public class AppSystemInfo
    {
        public string AppName { get; set; }
        public int DbVer { get; set; }
        public int ViewVer { get; set; }
        public string GeneralOptions { get; set; }
    }

    public class ServiceItem
    {
        public long ServiceId { get; set; }
        public string ctService { get; set; } = "";
        public bool Charging { get; set; }
        public bool PassengerService { get; set; }
        public int BSOG { get; set; }
        public string ctRules { get; set; } = "";
        public int ctIndex { get; set; }
        public int MembershipMonths { get; set; }
        public double MembershipFee { get; set; }
        public string BackColorName { get; set; } = "";
        public string ForeColorName { get; set; } = "";
        /// <summary>
        /// The Color values and the colour-name strings above are separate: setting one here does
        /// not update the other.
        /// </summary>
        public System.Drawing.Color BackColor { get; set; } = System.Drawing.Color.White;
        public System.Drawing.Color ForeColor { get; set; } = System.Drawing.Color.Black;
    }

    public class AppPreferences
    {
        /// <summary>
        /// PrefType is a public field, not a property like its neighbours.
        /// </summary>
        public AppPreferencesTypes PrefType;
        public long StaffId { get; set; }
        public string CtId { get; set; } = "";
        public string UserOptions { get; set; } = "";
    }

    public class AppSetting
    {
        public long SettingsId { get; set; }
        public ctxUserSettingTypes SettingsType { get; set; }
        public string SettingValue { get; set; } = "";
        public string StaffGroup { get; set; } = "";
    }

}
