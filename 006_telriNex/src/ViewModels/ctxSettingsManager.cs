using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Threading.Tasks;
using ctxDBS;
using ctxCore;
using ctxCore.CtxModels;
using ctxCore.Models;
using telriNex.Models;

namespace telriNex.ViewModels
{
    /// <summary>
    /// Central cache and writer for app lookup data. Each loader fills one list property, and
    /// schema methods bring the database up to the version numbers below. Errors are collected in
    /// SystemErrors rather than thrown, so callers must check the bool results and
    /// SystemErrorCount().
    /// </summary>
    public class ctxSettingsManager
    {
        #region APP SETTINGS
        /// <summary>
        /// Workspace version required by this app
        /// </summary>
        public static int RequiredWorkspaceVersion = 102;

        /// <summary>
        /// SetSystemVersion writes this value to DbVersion. Nothing shown here reads it back for
        /// comparison.
        /// </summary>
        public static int RequiredDatabaseVersion = 1992;
        /// <summary>
        /// Used to pass an instance of the DbFactory used by MainWindow
        /// So READ/WRITE Settings errors are passed back
        /// </summary>
        public DataFactory DbFactory { get; set; }
        public ctxSystemErrors SystemErrors { get; set; }
        public ProjectUser AppUser { get; set; }
        /// <summary>
        /// This returns 0 when no error list exists, so a zero count does not prove the error list
        /// was ever created.
        /// </summary>
        public int SystemErrorCount()
        {
            if (SystemErrors == null)
                return 0;
            return SystemErrors.ErrorCount();
        }

        /// <summary>
        /// Indentifies the current app so that prefernces are stored correctly
        /// Sub applications (add on options currently) e.g. invoice also has preferences for users
        /// </summary>
        public string CurrentAppName { get; set; } = "CTX";
        /// <summary>
        /// When standard app is being used this value is ""
        /// Otherwise it identifies the add on in use
        /// </summary>
        public string CurrentAppKey { get; set; } = "";

        /// <summary>
        /// Constructor requires ctxDBS.DataFactory settings and creates new SystemErrors object 
        /// </summary>
        /// <param name="d">DataFactory settings</param>
        public ctxSettingsManager(DataFactory d)
        {
            try
            {
                // The factory is stored without a null check. With a null factory, every later
                // database call throws inside its own try and only logs an error.
                DbFactory = d;
                SystemErrors = new ctxSystemErrors();
            }
            catch (Exception ex)
            {
                if (SystemErrors != null)
                    SystemErrors = new ctxSystemErrors();
                SystemErrors.AddError(ex.Message + " in InitSettingsManager");
            }
        }
        /// <summary>
        /// Property definition to hold the app settings or user preferences
        /// </summary>
        public List<AppSetting> AppSettings { get; set; }
        /// <summary>
        /// Property definition to hold all app coded lookups for comboboxes etc
        /// </summary>
        public List<AppCode> AppCodes { get; set; }
        /// <summary>
        /// Property definition to hold the charge rates lookup for comboboxes etc
        /// </summary>
        public List<AppCode> AllChargeRates { get; set; }

        /// <summary>
        /// Standard way of getting data (grouped by CodeType parent type e.g. lookup for all routes)
        /// </summary>
        /// <param name="tp">int identifies the required parent type</param>
        /// <returns></returns>
        public List<AppCode> GetCodeList(ctxConstants.ctxCodeTypes tp)
        {
            try
            {
                // If AppCodes has not been loaded yet, the query throws. The catch then logs the
                // error and returns null, so callers must handle a null list.
                List<AppCode> ans = (
                    from appcd in AppCodes
                    where appcd.ctParent == tp
                    select appcd).ToList();
                if (ans != null)
                    ans = ans.OrderBy(s => s.ctIndex).ToList();
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in GetCodeList");
                return null;
            }
        }

        /// <summary>
        /// Array for ServiceItem filled at run time to hold all System Services
        /// When complete it will define all charging periods 
        /// </summary>
        public List<ServiceItem> AppServices { get; set; }
        /// <summary>
        /// Array for Zones filled at run time to hold all Available Zones for this service/client
        /// </summary>
        public List<string> AppZones { get; set; }
        /// <summary>
        /// Array to hold the user preferences for the windows functionality
        /// </summary>
        public List<AppPreferences> AppPrefs { get; set; }
        /// <summary>
        /// Async task to load the app settings based on group param passed in
        /// </summary>
        /// <param name="Gp">Varchar(50) denotes the settings group to load</param>
        /// <returns></returns>
        public async Task<bool> LoadAppSettings(string Gp)
        {
            // If the procedure returns no rows, AppSettings keeps whatever it held before
            // (possibly null) and the method returns false.
            try
            {
                bool ans = false;
                DataTable d = null;
                SimpleParam p = new SimpleParam();
                List<SimpleParam> lP = new List<SimpleParam>();
                p = new SimpleParam();
                // The parameter name must match the one declared by
                // galretiaSys_System.GroupSystemSettings.
                p.ParamName = "@Gp";
                p.ParamType = "varchar(50)";
                p.ParamValue = Gp;
                lP.Add(p);
                d = await DbFactory.GetDataTableFromProcAsync("galretiaSys_System.GroupSystemSettings", "Settings", lP);
                if (d != null && d.Rows.Count > 0)
                {
                    // The list is replaced, not appended to, only once rows have arrived. A reload
                    // therefore discards the previous settings.
                    AppSettings = new List<AppSetting>();
                    AppSetting rec;
                    foreach (DataRow r in d.Rows)
                    {
                        rec = new AppSetting();
                        if (!Convert.IsDBNull(r["SettingsId"]))
                            rec.SettingsId = Convert.ToInt64(r["SettingsId"]);
                        if (!Convert.IsDBNull(r["StaffGroup"]))
                            rec.StaffGroup = Convert.ToString(r["StaffGroup"]);
                        if (!Convert.IsDBNull(r["SettingValue"]))
                            rec.SettingValue = Convert.ToString(r["SettingValue"]);
                        if (!Convert.IsDBNull(r["SettingsType"]))
                            rec.SettingsType = (ctxConstants.ctxUserSettingTypes)Convert.ToInt16(r["SettingsType"]);
                        AppSettings.Add(rec);
                    }
                    ans = true;
                }
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in LoadAppSettings");
                return false;
            }
        }
        /// <summary>
        /// Loads already set code colours lookup values into the app
        /// </summary>
        /// <returns>Asynchronous Task so we can continue to load further lookups</returns>
        public async Task<bool> LoadAppCodes()
        {
            // This follows the same rule as the settings load: with no rows, AppCodes is left
            // unchanged and false is returned.
            try
            {
                bool ans = false;
                DataTable d = null;
                d = await DbFactory.GetDataTableFromProcAsync("galretiaSys_System.AllSystemCodes", "ctCodes");
                if (d != null && d.Rows.Count > 0)
                {
                    AppCodes = new List<AppCode>();
                    AppCode rec;
                    foreach (DataRow r in d.Rows)
                    {
                        rec = new AppCode();
                        if (!Convert.IsDBNull(r["CodeId"]))
                            rec.CodeId = Convert.ToInt64(r["CodeId"]);
                        if (!Convert.IsDBNull(r["ctIndex"]))
                            rec.ctIndex = Convert.ToInt32(r["ctIndex"]);
                        if (!Convert.IsDBNull(r["ctCode"]))
                            rec.ctCode = Convert.ToString(r["ctCode"]);
                        if (!Convert.IsDBNull(r["ctRules"]))
                            rec.ctRules = Convert.ToString(r["ctRules"]);
                        if (!Convert.IsDBNull(r["ctParent"]))
                            rec.ctParent = (ctxConstants.ctxCodeTypes)Convert.ToInt32(r["ctParent"]);
                        if (!Convert.IsDBNull(r["BackColorName"]))
                            rec.BackColorName = Convert.ToString(r["BackColorName"]);
                        if (!Convert.IsDBNull(r["ForeColorName"]))
                            rec.ForeColorName = Convert.ToString(r["ForeColorName"]);
                        // Color.FromName does not throw on an unrecognised name. It returns a
                        // colour that is not a known colour, so bad names in the table surface
                        // only as odd display colours.
                        rec.BackColor = System.Drawing.Color.FromName(rec.BackColorName);
                        rec.ForeColor = System.Drawing.Color.FromName(rec.ForeColorName);
                        AppCodes.Add(rec);
                    }
                    ans = true;
                }
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in LoadAppSettings");
                return false;
            }
        }

        /// <summary>
        /// Loads already set charge rates lookup values into the app
        /// </summary>
        /// <returns>Asynchronous Task so we can continue to load further lookups</returns>
        public async Task<bool> LoadAllChargeRates()
        {
            // Unlike the other loaders, this list is always rebuilt, even when the query later
            // fails or returns nothing.
            try
            {
                bool ans = false;
                DataTable d = null;
                // The list is reset and seeded with a "Fixed Price" entry before the query. This
                // means it always holds at least that entry, even when the method returns false.
                this.AllChargeRates = new List<AppCode>();
                AppCode rec = new AppCode();
                rec.CodeId = 0;
                rec.ctCode = "Fixed Price";
                // The seeded Value "0" follows the same Value-equals-id rule as the database
                // rates, so a selection of 0 means fixed price.
                rec.Value = "0";
                rec.ctRules = "";
                this.AllChargeRates.Add(rec);
                d = await DbFactory.GetDataTableFromProcAsync("galretiaSys_System.AllSystemChargeRates", "ctRates");
                if (d != null && d.Rows.Count > 0)
                {
                    foreach (DataRow r in d.Rows)
                    {
                        rec = new AppCode();
                        if (!Convert.IsDBNull(r["RateId"]))
                            rec.CodeId = Convert.ToInt64(r["RateId"]);
                        if (!Convert.IsDBNull(r["RateName"]))
                            rec.ctCode = Convert.ToString(r["RateName"]);
                        if (!Convert.IsDBNull(r["ctRules"]))
                            rec.ctRules = Convert.ToString(r["ctRules"]);
                        // Value is the rate id as text. For example, RateId 17 gives Value "17",
                        // which lets comboboxes bind rates by string value.
                        rec.Value = rec.CodeId.ToString();
                        // Every database rate is tagged ChargeRates. The seeded fixed-price entry
                        // keeps the default parent.
                        rec.ctParent = ctxConstants.ctxCodeTypes.ChargeRates;
                        // This procedure returns no colour columns, so these colours come from
                        // whatever colour names AppCode holds by default.
                        rec.BackColor = System.Drawing.Color.FromName(rec.BackColorName);
                        rec.ForeColor = System.Drawing.Color.FromName(rec.ForeColorName);
                        this.AllChargeRates.Add(rec);
                    }
                    ans = true;
                }
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in LoadAppSettings");
                return false;
            }
        }
        /// <summary>
        /// Loads system list of services into memory object AppServices()
        /// </summary>
        /// <returns>Asynchronous Task so we can continue loading lookup</returns>
        public async Task<bool> LoadAppServices()
        {
            // With no rows, AppServices keeps its previous contents and false is returned.
            try
            {
                bool ans = false;
                DataTable d = null;
                d = await DbFactory.GetDataTableFromProcAsync("galretiaSys_System.AllSystemServices", "ctServices");
                if (d != null && d.Rows.Count > 0)
                {
                    AppServices = new List<ServiceItem>();
                    ServiceItem rec;
                    foreach (DataRow r in d.Rows)
                    {
                        rec = new ServiceItem();
                        if (!Convert.IsDBNull(r["ServiceId"]))
                            rec.ServiceId = Convert.ToInt64(r["ServiceId"]);
                        if (!Convert.IsDBNull(r["ctService"]))
                            rec.ctService = Convert.ToString(r["ctService"]);
                        if (!Convert.IsDBNull(r["ctRules"]))
                            rec.ctRules = Convert.ToString(r["ctRules"]);
                        if (!Convert.IsDBNull(r["Charging"]))
                            rec.Charging = Convert.ToBoolean(r["Charging"]);
                        if (!Convert.IsDBNull(r["PassengerService"]))
                            rec.PassengerService = Convert.ToBoolean(r["PassengerService"]);
                        if (!Convert.IsDBNull(r["BSOG"]))
                            rec.BSOG = Convert.ToInt32(r["BSOG"]);
                        if (!Convert.IsDBNull(r["ctIndex"]))
                            rec.ctIndex = Convert.ToInt32(r["ctIndex"]);
                        if (!Convert.IsDBNull(r["MembershipMonths"]))
                            rec.MembershipMonths = Convert.ToInt32(r["MembershipMonths"]);
                        // The database column MembershipPrice is stored in the MembershipFee
                        // property.
                        if (!Convert.IsDBNull(r["MembershipPrice"]))
                            rec.MembershipFee = Convert.ToDouble(r["MembershipPrice"]);
                        if (!Convert.IsDBNull(r["BackColorName"]))
                            rec.BackColorName = Convert.ToString(r["BackColorName"]);
                        if (!Convert.IsDBNull(r["ForeColorName"]))
                            rec.ForeColorName = Convert.ToString(r["ForeColorName"]);
                        rec.BackColor = System.Drawing.Color.FromName(rec.BackColorName);
                        rec.ForeColor = System.Drawing.Color.FromName(rec.ForeColorName);
                        AppServices.Add(rec);
                    }
                    ans = true;
                }
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in LoadAppServices");
                return false;
            }
        }
        /// <summary>
        /// This loads the distinct zone names used by service and client screens. Zones that are
        /// NULL or blank are skipped, and duplicates are kept as returned.
        /// </summary>
        public async Task<bool> LoadAppZones()
        {
            try
            {
                bool ans = false;
                DataTable d = null;
                d = await DbFactory.GetDataTableFromProcAsync("galretiaSys_System.AllSystemZones", "ctzones");
                if (d != null && d.Rows.Count > 0)
                {
                    // The list is replaced only when rows arrive. Otherwise earlier zones remain.
                    AppZones = new List<string>();
                    string rec = "";
                    foreach(DataRow r in d.Rows)
                    {
                        rec = "";
                        if (!Convert.IsDBNull(r["ctZone"]))
                            rec = Convert.ToString(r["ctZone"]);
                        if (!string.IsNullOrEmpty(rec))
                            AppZones.Add(rec);
                    }
                    ans = true;
                }
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in LoadAppServices");
                return false;
            }
        }
        /// <summary>
        /// Standard way of loading user preferences
        /// User preferences can be saved and loaded during desktop app operation
        /// </summary>
        /// <param name="stfId">Current User Id to load their preferences</param>
        /// <returns>Asynchronous Task so we can continue to operate whilst we wait for results</returns>
        public async Task<bool> LoadUserPrefsForApp(long stfId)
        {
            // If stfId is 0 (no user or profile found), the query is still run with that id.
            try
            {
                bool ans = false;
                DataTable d = null;
                SimpleParam p = new SimpleParam();
                List<SimpleParam> lP = new List<SimpleParam>();
                p = new SimpleParam();
                p.ParamName = "@ID";
                p.ParamType = "bigint";
                p.ParamValue = stfId;
                lP.Add(p);
                d = await DbFactory.GetDataTableFromProcAsync("galretiaSys_System.AllUserPrefs", "prefs", lP);
                if (d != null && d.Rows.Count > 0)
                {
                    // With no rows, AppPrefs keeps its earlier value (possibly null).
                    // GetUserPreferenceValue then falls back to "".
                    AppPrefs = new List<AppPreferences>();
                    AppPreferences rec;
                    foreach (DataRow r in d.Rows)
                    {
                        rec = new AppPreferences();
                        // StaffId comes from the argument, not from the row, so every loaded
                        // preference belongs to the requested user.
                        rec.StaffId = stfId;
                        if (!Convert.IsDBNull(r["CtId"]))
                            rec.CtId = Convert.ToString(r["CtId"]);
                        if (!Convert.IsDBNull(r["UserOptions"]))
                            rec.UserOptions = Convert.ToString(r["UserOptions"]);
                        if (!Convert.IsDBNull(r["galretiaType"]))
                            rec.PrefType = (ctxConstants.AppPreferencesTypes)Convert.ToInt32(r["galretiaType"]);
                        AppPrefs.Add(rec);
                    }
                    ans = true;
                }
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in LoadAppSettings");
                return false;
            }
        }
        /// <summary>
        /// When we change and save a setting this method is called to immediately update the DB so protecting the App from Aborts
        /// </summary>
        /// <param name="tp">ctxUserSettingTypes setting value to change/update</param>
        /// <param name="val">Value to save into DB in varchar(50) field</param>
        /// <returns>Asynchronous Task</returns>
        public async Task<bool> UpdateSystemSetting(ctxConstants.ctxUserSettingTypes tp, string val)
        {
            // This upserts one setting row keyed by group and type. The write happens immediately,
            // so a crash after the call keeps the value.
            try
            {
                SimpleParam p = new SimpleParam();
                List<SimpleParam> lP = new List<SimpleParam>();
                p.ParamName = "@Stf";
                p.ParamType = "varchar(50)";
                // AppUser must be set before calling. A null user throws inside the try, and the
                // method returns false with an error logged.
                p.ParamValue = this.AppUser.UserName;
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@Dte";
                p.ParamType = "DateTime";
                // This is the local machine time, not UTC.
                p.ParamValue = DateTime.Now;
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@Val";
                p.ParamType = "varchar(50)";
                p.ParamValue = val;
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@Gp";
                p.ParamType = "varchar(50)";
                // Settings are always written to the "ctxUsers" group, which is the same group
                // LoadStandardSettingsAndCodes reads. Writing any other group would not be seen on
                // reload.
                p.ParamValue = "ctxUsers";
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@Tp";
                p.ParamType = "int";
                // The enum value is passed as the int type key.
                p.ParamValue = tp;
                lP.Add(p);
                bool ans = await DbFactory.ctxRunStoredProcAsync("galretiaSys_System.UpsertGroupSetting", lP);
                // DbFactory errors are copied into SystemErrors but not cleared here. They stay on
                // the factory and are seen again by later ErrorCount checks.
                if (DbFactory.ErrorCount() > 0)
                    SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in UpdateSystemSetting");
                return false;
            }
        }
        /// <summary>
        /// When we change and save a preference setting this method is called to immediately update the DB so protecting the App from Aborts
        /// </summary>
        /// <param name="tp">ctxConstants.AppPreferencesTypes setting value to change/update</param>
        /// <param name="val">Value to save into DB in varchar(50) field</param>
        /// <returns>Asynchronous Task</returns>
        public async Task<bool> UpdateSystemPref(ctxConstants.AppPreferencesTypes tp, string val)
        {
            // Preferences are keyed by app name, user id and type, so each add-on keeps its own
            // rows for the same user.
            try
            {
                SimpleParam p = new SimpleParam();
                List<SimpleParam> lP = new List<SimpleParam>();
                p.ParamName = "@Opt";
                p.ParamType = "varchar(50)";
                p.ParamValue = val;
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@App";
                p.ParamType = "varchar(50)";
                // This uses CurrentAppName, so an add-on must set that property before saving, or
                // its preferences go under "CTX".
                p.ParamValue = this.CurrentAppName;
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@ID";
                p.ParamType = "bitint";
                // This is 0 when there is no user, no UserRef or no profile. The write then goes
                // to staff id 0.
                p.ParamValue = this.GetAppUsersStaffIdForThisApp();
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@Tp";
                p.ParamType = "int";
                p.ParamValue = tp;
                lP.Add(p);
                bool ans = await DbFactory.ctxRunStoredProcAsync("galretiaSys_System.UpsertUserPreference", lP);
                if (DbFactory.ErrorCount() > 0)
                    SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in UpdateUserPreference");
                return false;
            }
        }
        /// <summary>
        /// This returns the staff id to use for preferences, or 0 when the user, UserRef or
        /// AppProfile is missing.
        /// </summary>
        public  long GetAppUsersStaffIdForThisApp()
        {
            try
            {
                if (this.AppUser == null)
                    return 0;
                // An empty UserRef is treated the same as having no user at all.
                if (string.IsNullOrEmpty(this.AppUser.UserRef))
                    return 0;
                if (this.AppUser.AppProfile == null)
                    return 0;
                // Every app name currently maps to CTXDesktopStaffId, including unknown names
                // through the default branch.
                switch(CurrentAppName)
                {
                    case "CTX":
                        return this.AppUser.AppProfile.CTXDesktopStaffId;
                    case "valroLia":
                        return this.AppUser.AppProfile.CTXDesktopStaffId;
                    default:
                        return this.AppUser.AppProfile.CTXDesktopStaffId;
                }                
            }
            catch(Exception ex)
            {
                this.SystemErrors.AddError(ex.Message + " in GetAppusersStaffId");
                return 0;
            }
        }
        /// <summary>
        /// Loads all standard system app codes, settings, preferences services, zones and chargerates into memory
        /// </summary>
        /// <returns>true or false as to success</returns>
        public bool LoadStandardSettingsAndCodes(bool incPrefs = true)
        {
            // This starts all loaders together and blocks until they finish. It must run after
            // AppUser is set if preferences are wanted, because the staff id is read up front.
            try
            {
                bool ans = false;
                List<Task<bool>> myTasks = new List<Task<bool>>();
                // Each call starts its query immediately, so these loads run concurrently on the
                // same DbFactory.
                myTasks.Add(this.LoadAppCodes());
                myTasks.Add(this.LoadAppSettings("ctxUsers"));
                if (incPrefs)
                {
                    // The staff id is taken now. If AppUser is still null, preferences load for id
                    // 0.
                    myTasks.Add(this.LoadUserPrefsForApp(GetAppUsersStaffIdForThisApp()));
                }
                myTasks.Add(this.LoadAppServices());
                myTasks.Add(this.LoadAppZones());
                myTasks.Add(this.LoadAllChargeRates());
                // WhenAll completes only after every loader has finished.
                Task<bool[]> combinedTask = Task.WhenAll(myTasks);
                try
                {
                    // Wait blocks the calling thread. A fault in any task surfaces here as an
                    // AggregateException, which is logged rather than rethrown.
                    combinedTask.Wait();//need this else "Task was cancelled" exception is thrown as this operation isnt finished operating
                }
                catch (AggregateException ex)
                {
                    SystemErrors.AddError(ex.Message + " in LoadStandardSettinsAndCodes");
                }
                // Every loader catches its own exceptions and returns false, so completion only
                // means nothing escaped. It does not mean each loader returned true or found rows.
                if (combinedTask.Status == TaskStatus.RanToCompletion)
                    ans = true;
                                
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in LoadAppSettings");
                return false;
            }
        }
        /// <summary>
        /// Gets and returns the value of the setting based on the type
        /// </summary>
        /// <param name="tp">Setting type to find and return the setting value</param>
        /// <returns>setting value as a string (type judgement must be made by the caller)</returns>
        public string GetUserSettingValue(ctxConstants.ctxUserSettingTypes tp)
        {
            try
            {
                // If AppSettings is null, this throws and the method returns "". When several rows
                // share a type, the first in load order wins.
                AppSetting ans = (from setting in AppSettings
                                  where setting.SettingsType == tp
                                  select setting).FirstOrDefault();
                if (ans != null)
                    return ans.SettingValue;
                return "";
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in GetUserSettingValue");
                return "";
            }
        }
        /// <summary>
        /// Gets and returns the value of the setting based on the type
        /// </summary>
        /// <param name="tp">Setting type to find and return the setting value</param>
        /// <returns>setting value as a string (type judgement must be made by the caller)</returns>
        public string GetUserPreferenceValue(ctxConstants.AppPreferencesTypes tp)
        {
            try
            {
                // The same rules as GetUserSettingValue apply: a null AppPrefs gives "", and the
                // first matching type wins.
                AppPreferences ans = (from setting in AppPrefs
                                      where setting.PrefType == tp
                          select setting).FirstOrDefault();
                if (ans != null)
                    return ans.UserOptions;
                return "";
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in GetUserPrefValue");
                return "";
            }
        }
        /// <summary>
        /// Updates the current info record for the app
        /// </summary>
        /// <param name="inf">AppSystemInfo object with the details</param>
        /// <returns>Asynchronous task</returns>
        public async Task<bool> UpdateSystemInfo(AppSystemInfo inf)
        {
            // This upserts the row for inf.AppName. GeneralOptions is sent as SQL text.
            try
            {
                SimpleParam p = new SimpleParam();
                List<SimpleParam> lP = new List<SimpleParam>();
                p.ParamName = "@AppName";
                p.ParamType = "varchar(150)";
                p.ParamValue = inf.AppName;
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@DbVer";
                p.ParamType = "int";
                p.ParamValue = inf.DbVer;
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@ViewVer";
                p.ParamType = "int";
                p.ParamValue = inf.ViewVer;
                lP.Add(p);
                p = new SimpleParam();
                p.ParamName = "@General";
                p.ParamType = "text";
                p.ParamValue = inf.GeneralOptions;
                lP.Add(p);
                // As with the setting writes, factory errors are copied but not cleared.
                bool ans = await DbFactory.ctxRunStoredProcAsync("galretiaSys_System.UpsertAppSystemInfo", lP);
                if (DbFactory.ErrorCount() > 0)
                    SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in UpdateUserPreference");
                return false;
            }
        }
        /// <summary>
        /// Loads the system information from the current info record for the app into AppSystemInfo object passed in
        /// </summary>
        /// <param name="inf">AppSystemInfo object to fill</param>
        /// <returns>Asynchronous Task with the object if possible</returns>
        public async Task<AppSystemInfo> LoadctxSystemInfo(AppSystemInfo inf)
        {
            try
            {
                // Versions and options are reset first, so a missing row or a failure returns 0, 0
                // and "". AppName keeps the value passed in.
                inf.ViewVer = 0;
                inf.DbVer = 0;
                inf.GeneralOptions = "";
                DataTable d = null;
                string qry = "SELECT AppName, DbVersion, ViewVersion, GeneralOptions FROM ctxSystemInfo WHERE AppName = @AppName";
                SimpleParam p = new SimpleParam();
                List<SimpleParam> lP = new List<SimpleParam>();
                p.ParamName = "@AppName";
                p.ParamType = "varchar(150)";
                p.ParamValue = inf.AppName;
                lP.Add(p);
                d = await DbFactory.GetDataTableFromSQLAsync(qry, "info", lP);
                if (d != null && d.Rows.Count > 0)
                {
                    // Only the first row is read. AppName is the primary key of the table created
                    // in DoPreUpdateChecks, so there is at most one match.
                    DataRow r = d.Rows[0];
                    if (!Convert.IsDBNull(r["DbVersion"]))
                        inf.DbVer = Convert.ToInt32(r["DbVersion"]);
                    else
                        inf.DbVer = 0;
                    if (!Convert.IsDBNull(r["ViewVersion"]))
                        inf.ViewVer = Convert.ToInt32(r["ViewVersion"]);
                    else
                        inf.ViewVer = 0;
                    if (!Convert.IsDBNull(r["GeneralOptions"]))
                        inf.GeneralOptions = Convert.ToString(r["GeneralOptions"]);
                    else
                        inf.GeneralOptions = "";
                }
                return inf;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in LoadAppSettings");
                return inf;
            }
        }
        /// <summary>
        /// Checks to see if the required workspace version is in the system ctxSystemInfo table
        /// </summary>
        /// <returns>Asynchronous Task - if a version in the table is less than required an update is needed</returns>
        public async Task<bool> DatabaseUpdateRequired()
        {
            try
            {
                bool ans = false;
                // This reads the ViewVersion row for "ctxSystem", the same AppName that
                // SetSystemVersion writes.
                string qry = "SELECT CONVERT(VARCHAR(50),ViewVersion) FROM ctxSystemInfo WHERE AppName = 'ctxSystem'";
                string d = await DbFactory.GetOneValueAsync(qry);
                if (DbFactory.ErrorCount() > 0)
                {
                    SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                    // Errors are cleared after copying, so a failed query does not leave stale
                    // errors on the shared factory.
                    DbFactory.ClearErrors();
                }
                int v = 0;
                // A missing row or NULL gives v = 0, which always requests an update. Non-numeric
                // text throws, and the method then returns false.
                if (!string.IsNullOrWhiteSpace(d))
                    v = Convert.ToInt32(d);
                // For example, a stored value of 101 against a required 102 returns true, while
                // 102 or higher returns false.
                if (v < ctxSettingsManager.RequiredWorkspaceVersion)
                    ans = true;
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in UpdateSystemSchema");
                return false;
            }
        }
        /// <summary>
        /// Simple checks to ensure all fields, procs and views are present in the System Db
        /// </summary>
        /// <returns>Asynchronous Task</returns>
        public async Task<bool> DoPreUpdateChecks()
        {
            // Each check runs only if its object is missing, so repeating the method on an updated
            // database changes nothing.
            try
            {
                string qry;
                // The info table is created first so that version reads and writes have a table to
                // use.
                bool tblChk = await DbFactory.DoesTableExistAsync("ctxSystemInfo");
                if (!tblChk)
                {
                    qry = " CREATE TABLE ctxSystemInfo(";
                    qry += " [AppName] [varchar](150) NOT NULL PRIMARY KEY,";
                    qry += " [DbVersion] [int] NOT NULL,";
                    qry += " [ViewVersion] [int] NOT NULL,";
                    qry += " [GeneralOptions] [text] NULL";
                    qry += ") ";
                    long res = await DbFactory.ExecuteCommandSQLAsync(qry);
                    // Failure is recognised only when the result is -99 and the factory holds
                    // errors. Any other result is treated as success.
                    if (res == -99 && DbFactory.ErrorCount() > 0)
                    {
                        this.SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                        DbFactory.ClearErrors();
                        return false;
                    }
                }
                //Serious check for App ver 101 (ctxUserPreferences App column must exist else nothing will work)
                bool chk = await this.DbFactory.DoesFieldExistAsync("ctxUserPreferences", "App");
                // Preferences are upserted with an App value, so this column must exist before any
                // preference load or save.
                if(!chk)
                {
                    qry = "ALTER TABLE ctxUserPreferences ADD App VARCHAR(50) NULL";
                    long res = await DbFactory.ExecuteCommandSQLAsync(qry);
                    if (res == -99 && DbFactory.ErrorCount() > 0)
                    {
                        this.SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                        DbFactory.ClearErrors();
                        return false;
                    }
                }
                chk = await this.DbFactory.DoesFieldExistAsync("ctxStaff", "AppProfile");
                // This column is added as nullable text, so existing staff rows stay valid.
                if (!chk)
                {
                    qry = "ALTER TABLE ctxStaff ADD AppProfile text NULL";
                    long res = await DbFactory.ExecuteCommandSQLAsync(qry);
                    if (res == -99 && DbFactory.ErrorCount() > 0)
                    {
                        this.SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                        DbFactory.ClearErrors();
                        return false;
                    }
                }
                //Add two new columns to the ctCodes table so we can assign default appcodes colours
                //Check if BackColorName Exists
                chk = await DbFactory.DoesFieldExistAsync("ctCodes", "BackColorName");
                // Both colour columns are nullable, so existing codes load with no colour names.
                if (!chk)
                {
                    qry = "ALTER TABLE ctCodes ADD BackColorName varchar(150) NULL";
                    long res = await DbFactory.ExecuteCommandSQLAsync(qry);
                    if (res == -99 && DbFactory.ErrorCount() > 0)
                    {
                        this.SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                        DbFactory.ClearErrors();
                        return false;
                    }
                }
                chk = await DbFactory.DoesFieldExistAsync("ctCodes", "ForeColorName");
                if (!chk)
                {
                    qry = "ALTER TABLE ctCodes ADD ForeColorName varchar(150) NULL";
                    long res = await DbFactory.ExecuteCommandSQLAsync(qry);
                    if (res == -99 && DbFactory.ErrorCount() > 0)
                    {
                        this.SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                        DbFactory.ClearErrors();
                        return false;
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in DoPreUpdateChecks");
                return false;
            }
        }
        /// <summary>
        /// Refreshes a SQL workspace: missing fields, then SQL functions, views and procs
        /// </summary>
        /// <param name="ws">A sql workspace object (base type but derived for system and imports standard)</param>
        /// <returns></returns>
        public async Task<bool> RefreshWorkspace(galretiaSQLWorkspace ws)
        {
            try
            {
                //Run Field modules SQL string (ALTER TABLE...)
                List<MissingFieldItem> flds = ws.GetFieldChecks();
                // A failing ALTER here is logged and the loop moves on, unlike the later stages,
                // which stop at the first failure.
                if (flds != null)
                {
                    foreach (MissingFieldItem mi in flds)
                    {
                        bool chk = await this.DbFactory.DoesFieldExistAsync(mi.TableName, mi.FieldName);
                        if (!chk)
                        {
                            // The SQL comes from the workspace item, so the check and the ALTER
                            // must refer to the same table and field.
                            long res = await DbFactory.ExecuteCommandSQLAsync(mi.AlterTableSQL);
                            if (res == -99L && DbFactory.ErrorCount() > 0)
                            {
                                this.SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                                DbFactory.ClearErrors();
                            }
                        }
                    }
                }
                //Functions are down next
                List<string> qry = ws.GetFunctionsSQLList();
                if (qry != null)
                {
                    // Each stage runs only after the previous one succeeded. A failed stage stops
                    // the stages after it and returns false.
                    long res = await DbFactory.ExecuteSQLListAsync(qry);
                    if (res == -99L && DbFactory.ErrorCount() > 0)
                    {
                        this.SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                        DbFactory.ClearErrors();
                        return false;
                    }
                }
                //Views Next
                qry = ws.GetViewSQLList();
                if (qry != null)
                {
                    long res = await DbFactory.ExecuteSQLListAsync(qry);
                    if (res == -99L && DbFactory.ErrorCount() > 0)
                    {
                        this.SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                        DbFactory.ClearErrors();
                        return false;
                    }
                }
                //Now STORED PROCEDURES
                qry = ws.GetProcsSQLList();
                if (qry != null)
                {
                    long res = await DbFactory.ExecuteSQLListAsync(qry);
                    if (res == -99L && DbFactory.ErrorCount() > 0)
                    {
                        this.SystemErrors.AddLotsOfErrors(DbFactory.MyErrors);
                        DbFactory.ClearErrors();
                        return false;
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in RefreshWorkspace");
                return false;
            }
        }
        /// <summary>
        /// Always call this in mainwindow contructor BEFORE logon screen is presented to the user (Before LoadStandardSettingsAndCodes)
        /// Main way of combining the row check methods of DoPreUpdateChecks() and RefreshWorkspace() for only this app
        /// </summary>
        /// <returns>(Asynchronous Task) True if checks complete without error, false otherwise</returns>
        public async Task<bool> UpdateAndCheckSystem()
        {
            try
            {
                // The pre-update checks must succeed before the workspace is refreshed, because
                // the refresh assumes the base tables and columns exist.
                bool ans = await DoPreUpdateChecks();
                if (!ans)
                    return ans;
                // Only the system workspace is refreshed here. Other workspaces must be passed to
                // RefreshWorkspace separately.
                galretiaSystemSQLWorkspace ws = new galretiaSystemSQLWorkspace();
                ans = await this.RefreshWorkspace(ws);
                return ans;
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in DoPreUpdateChecks");
                return false;
            }
        }
        /// <summary>
        /// Always call this whenever an UPDATE is made to the app, as on clientside verion is checked for upgrades when accepting a logon
        /// </summary>
        /// <returns>Asynchronous task - true/false</returns>
        public async Task<bool> SetSystemVersion()
        {
            try
            {
                // This writes the required versions as the database's current versions. Once it
                // succeeds, DatabaseUpdateRequired returns false until RequiredWorkspaceVersion is
                // raised again.
                AppSystemInfo inf = new AppSystemInfo();
                //MUST MAKE SURE WE UPDATE THESE VERSION NUMBERS EVERY TIME ANY app update is made
                inf.AppName = "ctxSystem";
                inf.DbVer = RequiredDatabaseVersion;
                // For example, writing 102 makes the next check compare 102 < 102, which gives
                // false, so no update is needed.
                inf.ViewVer = RequiredWorkspaceVersion;
                inf.GeneralOptions = "";//For Furture user if needed
                return await this.UpdateSystemInfo(inf);
            }
            catch (Exception ex)
            {
                SystemErrors.AddError(ex.Message + " in SetSystemVersion");
                return false;
            }
        }

        #endregion

    }
}
