using System.Net.Http;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading;
using ctxCore.Models;
using ctxReportingCore;
using dalneRio;
using Microsoft.Identity.Client;
using Microsoft.Identity.Client.Extensibility;
using nordaTec;

/// <summary>The library calls the program does not make, against the stand-ins (VALROLIA_TEST_WEB,
/// VALROLIA_TEST_SQL), signed in as the staff account.</summary>
public class LibraryCallsTests
{
    /// <summary>
    /// This must end with a slash, because SignIn and the tests append "api/", "v1.0" and the
    /// tenant straight onto it.
    /// </summary>
    static readonly string Web = Environment.GetEnvironmentVariable("VALROLIA_TEST_WEB") ?? "https://127.0.0.1:5445/";
    const string Pid = "950897ba-ea7a-487a-87ff-769d0ed52552";
    /// <summary>
    /// SignIn deletes and recreates this folder, and it then holds the token caches, the local
    /// templates and the Microsoft 365 cache.
    /// </summary>
    static readonly string Dir = Path.Combine(Path.GetTempPath(), "LibraryCallsTests");
    /// <summary>
    /// Lazy's default thread-safe mode runs SignIn once even when tests start together, and every
    /// test awaits the same task. SignIn is async, so a failure is stored in that task rather than
    /// thrown by the Lazy, and every later await rethrows it.
    /// </summary>
    static readonly Lazy<Task<ctxAuthManager>> SignedIn = new Lazy<Task<ctxAuthManager>>(SignIn);

    /// <summary>The sign-in page answered as a user would, without a window.</summary>
    class FormWebUi : ICustomWebUi
    {
        readonly string user;
        public FormWebUi(string user) { this.user = user; }

        /// <summary>
        /// GETs the page without following redirects, so that the 3xx answer to the POST keeps its
        /// Location header. It collects the hidden inputs and sets both username and password to
        /// the account name. It posts the form back and hands the Location to MSAL as the redirect
        /// that carries the result. The regex matches only inputs written as type, name, value in
        /// that order with double quotes, and ToDictionary throws if two hidden fields share a
        /// name. The redirect and token arguments are not used.
        /// </summary>
        public async Task<Uri> AcquireAuthorizationCodeAsync(Uri page, Uri redirect, CancellationToken ct)
        {
            var http = new HttpClient(new HttpClientHandler { AllowAutoRedirect = false });
            var html = await http.GetStringAsync(page);
            var form = Regex.Matches(html, "type=\"hidden\" name=\"([^\"]*)\" value=\"([^\"]*)\"").Cast<Match>()
                .ToDictionary(m => WebUtility.HtmlDecode(m.Groups[1].Value), m => WebUtility.HtmlDecode(m.Groups[2].Value));
            form["username"] = form["password"] = user;
            return (await http.PostAsync(page, new FormUrlEncodedContent(form))).Headers.Location;
        }
    }

    static async Task<ctxAuthManager> SignIn()
    {
        ctxAPIMappings.BaseUrl = ctxReporting.BaseUrl = ProjectCloudStorageAPI.DataRootURL = Web + "api/";
        UserBuilder.AzureADB2CHostname = new Uri(Web).Authority;
        OfficeAuthService.GraphBaseUrl = Web + "v1.0";
        // Starts each run with an empty folder for the auth manager's cache files.
        if (Directory.Exists(Dir)) Directory.Delete(Dir, true);
        Directory.CreateDirectory(Dir);
        var auth = new ctxAuthManager(null, Dir, "b2c") { AppKey = "YOUR-APP-KEY" };
        Assert.True(await auth.PrepareAuth());
        // Signs in as "staff" through FormWebUi. The result is discarded: MSAL keeps the token in
        // the PCA's cache, and the TrySilentSignIn on the next line must then return the staff
        // account's UserRef.
        await auth.PCA.AcquireTokenInteractive(UserBuilder.Scopes).WithCustomWebUi(new FormWebUi("staff")).ExecuteAsync();
        Assert.Equal("ed5ce7dc-d8f1-4919-b364-871b242e4dd5", (await auth.TrySilentSignIn()).UserRef);
        Assert.True(await auth.ConfirmIxrolorStaff(Pid));
        return auth;
    }

    /// <summary>
    /// Builds a new service on every call, with the token of the one shared sign-in.
    /// </summary>
    static async Task<ctxApplicationApiService> Api() => new ctxApplicationApiService(Pid, (await SignedIn.Value).TheUsersToken, null) { AppKey = "YOUR-APP-KEY" };

    [Fact]
    public async Task LiveMessagesReachTheHubGroupsHistoryAndCache()
    {
        var go = new galretiaGoSignalRService((await SignedIn.Value).TheUsersToken);
        var got = new TaskCompletionSource<ctxGoMessage>();
        // The handler is attached before connecting so the echoed chat cannot arrive unseen.
        // TrySetResult ignores any further "Chat" after the first instead of throwing.
        go.NewMessageReceived += (s, m) => { if (m.Messagename == "Chat") got.TrySetResult(m); };
        Assert.True(await go.ConnectAsync(Pid, "Office"));
        Assert.True(await go.JoinGroup("Drivers"));
        Assert.True(await go.SendMessageAsync(new ctxGoMessage { Messagename = "Chat", Message = "Hi", ToUserRef = "Drivers" }));
        // WhenAny returns whichever task finishes first. The assert passes only if the message
        // came within 5 seconds, so the following .Result cannot block.
        Assert.Same(got.Task, await Task.WhenAny(got.Task, Task.Delay(5000)));
        // The sender is in "Drivers" itself, so it receives its own message, and the hub must have
        // filled FromName with the signed-in user's display name.
        Assert.Equal((await SignedIn.Value).AppUser.DisplayName, got.Task.Result.FromName);
        Assert.True(await go.LeaveGroup("Drivers"));
        Assert.True(await go.SendSystemMessageAsync(new ctxGoMessage { Messagename = "Refresh", Message = "Batches" }));
        Assert.Contains(await go.GetActiveGoLiveUsers(Pid), u => u.UserRef == "ed5ce7dc-d8f1-4919-b364-871b242e4dd5");
        Assert.Contains(await go.GetAllProjectStaffGoLiveUsers(Pid), u => u.DisplayName == "Demo User");
        Assert.Contains(await go.GetOfficeMessageHistory(Pid, DateTime.Today), m => m.Message == "Hi");
        // The "Refresh" system message sent above must be held in the "Office" group's cache.
        // Clearing it leaves the project's cache empty, as the next two asserts check.
        Assert.Contains(await go.GetGroupCachedMessages(Pid, "Office"), m => m.Message == "Batches");
        Assert.True(await go.ClearGroupCachedMessages(Pid, "Office", "Refresh"));
        Assert.Empty(await go.GetCachedMessages(Pid));
        await go.Disconnect();
    }

    [Fact]
    public async Task ProjectAndUserAdministrationGoesThroughTheWebApi()
    {
        var auth = await SignedIn.Value;
        // The list for "demo" must hold exactly one connection, named "Demo Transport".
        Assert.Equal(new[] { "Demo Transport" }, (await auth.GetIxrolorConnections("demo")).Select(c => c.ProjectName));
        Assert.Contains(await auth.GetUsersConnections(), c => c.ProjectId == Pid);
        Assert.True(await auth.AddUsersGoSession(Pid, "valroLia"));
        var api = new ctxApplicationApiService(Pid, "stale", null) { AppKey = "YOUR-APP-KEY" };
        // With the "stale" token the call must yield null. The same service then works once the
        // real token is set on the next line.
        Assert.Null(await api.GetProjectPublicInfo(Pid));
        api.Token = auth.TheUsersToken;
        var uRef = await api.AddNewProjectUser("New Driver", "new+driver@demo-transport.test", new UserAppProfile { ProjectId = Pid, valroLia = 1 });
        // A newly added user shows among the pending profiles and, as the next line checks, not
        // among the project's user profiles.
        Assert.Contains(await api.GetAllProjectPendingProfiles(Pid), p => p.UserRef == uRef && p.Email == "new+driver@demo-transport.test");
        Assert.DoesNotContain(await api.GetAllProjectUsersProfiles(Pid), p => p.UserRef == uRef);
        // The removed user's ref comes back quoted like a JSON string, so the quotes are trimmed
        // before comparing.
        Assert.Equal(uRef, (await api.DeleteProjectUser(new ProjectUser { UserRef = uRef }, Pid)).Trim('"'));
        Assert.DoesNotContain(await api.GetAllProjectPendingProfiles(Pid), p => p.UserRef == uRef);
        var info = await api.GetProjectPublicInfo(Pid);
        info.PublicWeb = "https://example.test/tests";
        await api.UpdateProjectPublicInfo(info);
        Assert.Equal("https://example.test/tests", (await api.GetProjectPublicInfo(Pid)).PublicWeb);
    }

    [Fact]
    public async Task SqlProceduresAndDocumentsRunThroughTheWebApi()
    {
        var api = await Api();
        // Guid "N" format gives 32 hex digits without hyphens, so each run uses a document path no
        // earlier run has written.
        var doc = "DataRoot/tests/" + Guid.NewGuid().ToString("N");
        Assert.Equal(3, Convert.ToInt32((await api.GetDataTableAsync(new ctxLegacyMessage { SQLText = "SELECT COUNT(*) AS N FROM ctxCustomers" }, Pid)).Rows[0]["N"]));
        var rows = await api.GetDataTableFromProcAsync(new ProcRunner { ProcName = "dbo.CustomerMailing", ParamList = new List<SimpleParam>() }, Pid);
        Assert.Equal(3, rows.Rows.Count);
        // Before anything is written, the unknown document reads as an empty string with progress
        // -1. After the write it reads back as the stored JSON with progress 1.
        Assert.Equal("", await api.GetJsnResultFromData(doc));
        Assert.Equal(-1, await api.GetProgressResult(doc));
        Assert.Equal("{\"A\":1}", await api.UpdateObjectOnData("{\"A\":1}", doc));
        Assert.Equal("{\"A\":1}", await api.GetJsnResultFromData(doc));
        Assert.Equal(1, await api.GetProgressResult(doc));
    }

    [Fact]
    public async Task TemplateUploadsShowInTheCloudMap()
    {
        var local = Path.Combine(Dir, "Templates");
        Directory.CreateDirectory(Path.Combine(local, "Notes"));
        File.WriteAllText(local + "\\Test Letter.rtf", "{\\rtf1 a}");
        File.WriteAllText(Path.Combine(local, "Notes", "Note.rtf"), "{\\rtf1 b}");
        var store = new ProjectCloudStorageAPI("Demo Transport", null, local) { AccessToken = (await SignedIn.Value).TheUsersToken };
        Assert.True(await store.UploadSingleFile(local + "\\Test Letter.rtf"));
        Assert.True(await store.UploadFolder(local + "\\Notes"));
        Assert.True(await store.UploadReportTemplates(local));
        var map = await store.GetCloudFolderMappings();
        // The root folder is mapped with the Name "", and its file items are named by file name
        // alone. A subfolder's items carry the folder path as a prefix, as in "Notes/Note.rtf" on
        // the next line.
        Assert.Contains(map.Single(f => f.Name == "").Items, i => i.Name == "Test Letter.rtf");
        Assert.Contains(map.Single(f => f.Name == "Notes").Items, i => i.Name == "Notes/Note.rtf");
        Assert.Equal(0, store.ctErrorCount);
    }

    [Fact]
    public async Task ReportProceduresAreCreatedReadListedAndDeleted()
    {
        var rep = new ctxReporting(Environment.GetEnvironmentVariable("VALROLIA_TEST_SQL"));
        var def = new ctxReportDef { ProcName = "TestTrips", WorkingTableName = "Trips", ReportParams = "PP,0,Id|MN,12,Min" };
        const string query = "SELECT COUNT(*) AS N FROM ctxCustomers WHERE CustomerId >= @MN";
        Assert.True(await rep.CreateProcFromDefAndQuery(def, query, false, true));
        Assert.Contains("TestTrips", await rep.GetListOfAllStoredProcs());
        Assert.Equal(query, (await rep.GetProcSQL("TestTrips", true)).Trim());
        // Created without the fourth argument, the procedure gets a new name, and def.ProcName
        // changes to "TestTrips" followed by today's date as ddMMyyyy.
        Assert.True(await rep.CreateProcFromDefAndQuery(def, query, false));
        Assert.StartsWith("TestTrips" + DateTime.Now.ToString("ddMMyyyy"), def.ProcName);
        // Runs the query with MN = 2, so only customers with CustomerId of 2 or more are counted.
        Assert.Equal(2, Convert.ToInt32((await rep.RunCtxReport(def, new List<ctxParam> { new ctxParam { ParamName = "MN", ParamValue = 2 } })).Rows[0]["N"]));
        Assert.True(await rep.DeleteProc(def.ProcName));
        Assert.False(await rep.DoesProcExist(def.ProcName));
        // The same two parameters in the reverse order check that creation also works when PP
        // comes last.
        var ppLast = new ctxReportDef { ProcName = "TestTripsPPLast", WorkingTableName = "Trips", ReportParams = "MN,12,Min|PP,0,Id" };
        Assert.True(await rep.CreateProcFromDefAndQuery(ppLast, query, false, true));
        Assert.True(await rep.DeleteProc("TestTripsPPLast"));
        Assert.True(await rep.CreateReportingTable("TestReports"));
        Assert.True(await rep.DeleteTable("TestReports"));
        Assert.False(await rep.DoesTableExist("TestReports"));
        Assert.True(await rep.CreateDefaultMailingLists() > 0);
        Assert.Null(rep.MyErrors);
    }

    [Fact]
    public async Task AMissingProcedureIsCreatedFromTheReportLibrary()
    {
        var rep = new ctxReporting(Environment.GetEnvironmentVariable("VALROLIA_TEST_SQL"));
        var client = (await Api()).GetAppClient();
        var def = (await rep.LoadAllReportsCloud(client, Pid)).AllReportDefs.Single();
        // The result is ignored because the procedure may not exist yet. What counts is that it is
        // gone before the next run.
        await rep.DeleteProc(def.ProcName);
        // With the procedure missing, the run yields null and records its name in MissingProcs.
        // The following calls fetch its creation from the cloud library and run it.
        Assert.Null(await rep.RunCtxReport(def, null));
        Assert.Equal(new[] { def.ProcName }, rep.MissingProcs);
        Assert.True(await rep.ExcecuteListOfTasks(await rep.GetMissingProcsFromCloud(client, Pid)));
        Assert.True((await rep.RunCtxReport(def, null)).Rows.Count > 0);
    }

    [Fact]
    public async Task Microsoft365SendsTheTestMailAndDownloadsASharedFile()
    {
        // Only awaited so that SignIn has set the static URLs and Dir is fresh; the token is not
        // used.
        await SignedIn.Value;
        var office = new OfficeManager(null) { OfficeClientId = "7d2f9c4e-5a1b-4c3d-9e8f-0a1b2c3d4e5f", OfficeTennant = "demotransport.example", OfficeInstance = Web, OfficeScopes = new[] { "Mail.Send" }, CachePath = Dir };
        // The first sign-in, as the Microsoft 365 connect window would make it; ConnectToGraph then signs in from the cache.
        var pca = PublicClientApplicationBuilder.Create(office.OfficeClientId).WithAuthority(Web + office.OfficeTennant).WithInstanceDiscovery(false).WithRedirectUri("http://localhost").Build();
        new TokenCacheHelper(Dir + "\\ctxOffice.msalcache.bin3").EnableSerialization(pca.UserTokenCache);
        // Signs in as "demo" into the cache file set up on the line above, without a window.
        await pca.AcquireTokenInteractive(office.OfficeScopes).WithCustomWebUi(new FormWebUi("demo")).ExecuteAsync();
        Assert.True(await office.ConnectToGraph());
        Assert.True(await office.SendTestEmail("ann@demo-transport.test"));
        var file = await office.DownloadFileBytes("https://demotransport.example/shared/Shared%20Notes.txt");
        Assert.Equal(".txt", file.FileExtension);
        Assert.StartsWith("Shared notes", System.Text.Encoding.UTF8.GetString(file.FileBytes));
        Assert.Null(await office.DownloadFileBytes("https://demotransport.example/shared/None.txt"));
        Assert.Equal(1, office.ErrorCount());
    }

    [Fact]
    public async Task RefusedCallsGiveTheirFailureValues()
    {
        var api = new ctxApplicationApiService(Pid, "not-a-token", null) { AppKey = "YOUR-APP-KEY" };
        Assert.Null(await api.GetProjectPublicInfo(Pid));
        Assert.Null(await api.GetDataTableAsync(new ctxLegacyMessage { SQLText = "SELECT 1" }, Pid));
        // The ErrorString matches the reason phrase of HTTP 401.
        Assert.Equal("Unauthorized", api.ErrorString);
        var go = new galretiaGoSignalRService("not-a-token");
        string failed = null;
        // The handler keeps the failure message, so the test can check that ConnectAsync reported
        // a reason as well as returning false.
        go.ConnectionFailed += (s, ok, msg) => failed = msg;
        Assert.False(await go.ConnectAsync(Pid));
        Assert.NotNull(failed);
    }

    [Fact]
    public async Task MissingFilesAreNeitherUploadedNorDownloaded()
    {
        // The "Empty" folder is never created, and neither the file nor the folder uploaded below
        // exists.
        var store = new ProjectCloudStorageAPI("Demo Transport", null, Path.Combine(Dir, "Empty")) { AccessToken = (await SignedIn.Value).TheUsersToken };
        Assert.False(await store.UploadSingleFile(Path.Combine(Dir, "None.rtf")));
        Assert.False(await store.UploadFolder(Path.Combine(Dir, "None")));
        Assert.False(await store.DownloadSpecificFile("None.rtf"));
        // The message comes from the last call, the download of a file the cloud folder does not
        // hold.
        Assert.Equal("File not found", store.InfoMessage);
    }

    [Fact]
    public async Task AMissingProcedureIsReportedByProcRunner()
    {
        var api = await Api();
        Assert.Null(await api.GetDataTableFromProcAsync(new ProcRunner { ProcName = "dbo.NoSuchProc", ParamList = new List<SimpleParam>() }, Pid));
        // The ErrorString matches the reason phrase of HTTP 400, which comes back for a procedure
        // that does not exist.
        Assert.Equal("Bad Request", api.ErrorString);
    }
}
