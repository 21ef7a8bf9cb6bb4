/*
 * Supplies the web API's endpoint addresses as computed static properties, each one the current
 * BaseUrl joined to a fixed relative path. Because every property reads BaseUrl again on each
 * access, a new BaseUrl takes effect for every address at once, whenever it is set. ReadSetting
 * scans the config file's appSettings entries for one key. It is used both for BaseUrl here and
 * for other settings elsewhere, and it gives the supplied fallback on any miss or error.
 */
using System;
using System.IO;
using System.Xml;

namespace nordaTec
{
    /// <summary>
    /// The addresses of the product's web API. Every address is built from BaseUrl, which starts
    /// from the appSettings key "ctxApiBaseUrl" of the program's config file when it has one, and
    /// which a caller may set before the first call.
    /// </summary>
    public static class ctxAPIMappings
    {
        /// <summary>
        /// The initializer runs once, when the class is first touched, so the config file is read
        /// only then. The paths below are appended with no separator, so BaseUrl must end with a
        /// slash. For example, ".../api/" + "Session" gives ".../api/Session".
        /// </summary>
        public static string BaseUrl { get; set; } = ReadSetting("ctxApiBaseUrl", "https://api.ctxservices.example/api/");

        /// <summary>
        /// This is BaseUrl itself, with no path added.
        /// </summary>
        public static string DataRootURL => BaseUrl;

        // Configuration and accounts
        public static string GetB2CConfigURL => BaseUrl + "Config/B2C";
        /// <summary>
        /// Each address below is plain concatenation, so any query string or id has to be added by
        /// the caller after the path.
        /// </summary>
        public static string GetGeneralConfigURL => BaseUrl + "Config/General";
        public static string AppUrl => BaseUrl + "App";
        public static string AcivateUserUrl => BaseUrl + "App/Activate";
        public static string AddDemoUserURL => BaseUrl + "App/DemoUser";
        public static string DemoUrl => BaseUrl + "Demo";
        public static string SessionUrl => BaseUrl + "Session";
        public static string torrelorUrl => BaseUrl + "Projects";
        public static string torrelorStaffUrl => BaseUrl + "Projects/Staff";

        // Profiles and projects
        public static string ctxRequestUserProfilesUrl => BaseUrl + "Profiles";
        public static string ctxRequestUserActivationProfilesUrl => BaseUrl + "Profiles/Activation";
        public static string ctxRequestAllUserProfilesUrl => BaseUrl + "Profiles/All";
        public static string UpdateUserGeneralProfileUrl => BaseUrl + "Profiles/General";
        public static string UpdateUserAppProfileUrl => BaseUrl + "Profiles/App";
        public static string ctxDeleteUserProfileUrl => BaseUrl + "Profiles/Delete";
        public static string ctxRegisterUsersUrl => BaseUrl + "Users/Register";
        public static string ctxRegisterNewUserUrl => BaseUrl + "Users/RegisterNew";
        public static string ctxRequestProjectUsersUrl => BaseUrl + "Project/Users";
        public static string ctxUpdateProjectUsersRoleUrl => BaseUrl + "Project/UserRole";
        public static string ctxRequestProjectPublicInfoUrl => BaseUrl + "Project/PublicInfo";
        public static string ctxUpdateProjectPublicInfoUrl => BaseUrl + "Project/PublicInfo/Update";
        public static string ctxRequestProjectDetailsUrl => BaseUrl + "Project/Details";
        public static string ctxUpdateProjectDetailsUrl => BaseUrl + "Project/Details/Update";
        public static string RunSQLUrl => BaseUrl + "Data/RunSQL";
        public static string ProcRunnerUrl => BaseUrl + "Data/ProcRunner";

        // Live messaging
        public static string GetctxGoLiveConnectionUrl => BaseUrl + "GoLive/Negotiate";
        public static string SendMessageUrl => BaseUrl + "GoLive/SendMessage";
        public static string SendSystemMessageUrl => BaseUrl + "GoLive/SendSystemMessage";
        public static string AddToSignalRGroupUrl => BaseUrl + "GoLive/AddToGroup";
        public static string RemoveFromSignalRProjectGroupUrl => BaseUrl + "GoLive/RemoveFromGroup";
        public static string GetCurrentGoLiveUsersUrl => BaseUrl + "GoLive/CurrentUsers";
        public static string GetAllStaffHubUserssUrl => BaseUrl + "GoLive/AllUsers";
        public static string GetMessageHistoryForUserType => BaseUrl + "GoLive/MessageHistory";
        public static string GetCachedMessagesForGroupUrl => BaseUrl + "GoLive/CachedMessages";
        public static string ClearCachedMessagesForGroupUrl => BaseUrl + "GoLive/ClearCachedMessages";

        /// <summary>
        /// Reads one appSettings value from the running program's config file; fallback when the
        /// file or the key is not there.
        /// </summary>
        internal static string ReadSetting(string key, string fallback)
        {
            // Reading or parsing errors, such as malformed XML, are caught by the empty catch
            // below and end in the fallback.
            try
            {
                // This is the path of the current AppDomain's configuration file. A null or empty
                // path, or a file that does not exist, returns the fallback without parsing
                // anything.
                var file = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
                if (string.IsNullOrEmpty(file) || !File.Exists(file)) return fallback;
                var doc = new XmlDocument();
                doc.Load(file);
                // Only add elements directly under /configuration/appSettings are examined, in
                // document order, so the first entry with the key wins.
                foreach (XmlElement add in doc.SelectNodes("/configuration/appSettings/add"))
                {
                    // The key is compared exactly and case-sensitively. A matching entry with no
                    // value attribute returns an empty string, not the fallback.
                    if (add.GetAttribute("key") == key) return add.GetAttribute("value");
                }
            }
            catch (Exception)
            {
            }
            // This is reached when the key is not found or any step threw.
            return fallback;
        }
    }
}
