// Makes, once each, the library calls the program does not make, against the stand-ins (the web
// stand-in's address is in App.config), and prints each result: sign-in and the web API's project
// and user administration (nordaTec), live messaging (galretiaGoSignalRService), the template
// store (dalneRio), report administration (ctxReporting) and Microsoft 365 (OfficeManager). What a
// run stores (messages, documents, uploads, procedures) is shown again by the next run.
// Run under Mono with MONO_IOMAP=all, under xvfb-run without a display: the sign-in dialogs are
// filled in here as a user would, as the staff account (staff/staff) and, for Microsoft 365, demo/demo.
using System.Data;
using System.Threading;
using System.Windows.Forms;
using ctxCore.Models;
using ctxReportingCore;
using dalneRio;
using Newtonsoft.Json;
using nordaTec;

/// <summary>
/// Main runs the calls in one fixed order because later steps depend on earlier results. The
/// sign-in supplies the token, the first connection search supplies the project id,
/// GetUsersConnections supplies the connection string, and the cloud library supplies the report
/// that is run.
/// </summary>
static class Program
{
    /// <summary>
    /// The background filler reads this on every pass, so a dialog gets whatever pairs are current
    /// when it is noticed. Each assignment therefore comes just before the call that opens a
    /// window.
    /// </summary>
    static string[] fill;   // the next sign-in dialog's answers: field, value, field, value ...

    /// <summary>
    /// A string prints as it is. Any other value, including null and the lazy Select sequences
    /// passed below, is serialized by Json.NET, so null prints as null and a sequence prints as a
    /// JSON array.
    /// </summary>
    static void Show(string call, object result) =>
        Console.WriteLine($"{call}: {(result is string s ? s : JsonConvert.SerializeObject(result))}");

    /// <summary>Fills each sign-in dialog's fields from "fill" and presses its first button.</summary>
    static void FillDialogs() => new Thread(() =>
    {
        // The loop polls every 300 ms for as long as the process lives. The thread is marked as
        // background, so it does not keep the program running after Main returns.
        for (;; Thread.Sleep(300))
            try
            {
                // OpenForms is copied to a list before looping, and each form's controls are
                // touched only through Invoke on that form's thread. Any exception, such as a form
                // closing between the copy and the Invoke, is swallowed and the next pass tries
                // again.
                foreach (var f in Application.OpenForms.Cast<Form>().ToList())
                    f.Invoke(new Action(() =>
                    {
                        // A form counts as a sign-in dialog only if some nested TextBox is named
                        // password. Once that box holds text the form is skipped, so a dialog is
                        // not filled and submitted twice.
                        if (!(f.Controls.Find("password", true).FirstOrDefault() is TextBox pw) || pw.Text != "") return;
                        // Pairs are read two at a time. With fill = {username, staff, password,
                        // staff}, step i=0 sets username to staff and step i=2 sets password to
                        // staff. First throws when a named field is absent, and the outer catch
                        // then skips the button press.
                        for (var i = 0; i < fill.Length; i += 2) f.Controls.Find(fill[i], true).First().Text = fill[i + 1];
                        ((Button)f.AcceptButton).PerformClick();
                    }));
            }
            catch (Exception) { }
    }) { IsBackground = true }.Start();

    static async Task Main()
    {
        // The filler is started before anything else so that it is already polling when
        // PrepareAuth or ctxSignIn opens a window.
        FillDialogs();
        var dir = Path.Combine(Path.GetTempPath(), "LibraryExample");
        // CreateDirectory also creates every missing parent. The backslash separators rely on
        // running under Mono with MONO_IOMAP=all.
        Directory.CreateDirectory(dir + "\\Templates\\Letters");
        // The format yields 14 digits, with the time of day in the last six. These last six are
        // what Substring(8) keeps further down. The stamp makes names and stored values differ
        // from run to run.
        var stamp = DateTime.Now.ToString("yyyyMMddHHmmss");

        // Sign-in (B2C) and the profile edit and password reset flows.
        var auth = new ctxAuthManager(null, dir, "example") { AppKey = "YOUR-APP-KEY" };
        Show("PrepareAuth", await auth.PrepareAuth());
        fill = new[] { "username", "staff", "password", "staff" };
        // A failed sign-in yields null, so the auth manager's ErrorString is printed instead of a
        // display name.
        Show("ctxSignIn", (await auth.ctxSignIn())?.DisplayName ?? auth.ErrorString);
        Show("IsIxrolorStaff", auth.IsIxrolorStaff());
        // The profile edit adds a DisplayName pair, so the stored display name carries this run's
        // stamp.
        fill = new[] { "username", "staff", "password", "staff", "DisplayName", "Support Staff " + stamp };
        Show("OnEditProfile", (await auth.OnEditProfile(null, EventArgs.Empty))?.DisplayName);
        fill = new[] { "username", "staff", "password", "staff" };
        Show("OnPasswordReset", (await auth.OnPasswordReset())?.DisplayName);

        // Project and user administration through the web API.
        var search = await auth.GetIxrolorConnections("Demo");
        Show("GetIxrolorConnections", search?.Select(c => c.ProjectName));
        // search[0] is indexed with no check, so a null or empty search throws here. Its
        // ProjectId, pid, is used by every project call that follows.
        var pid = search[0].ProjectId;
        Show("GetUsersConnectionsWithActivation", (await auth.GetUsersConnectionsWithActivation("DEMO-ACT-0001"))?.Select(c => c.ProjectName));
        var pending = await auth.GetUsersActivationProfiles();
        Show("GetUsersActivationProfiles", pending?.Select(p => p.ProjectName));
        // pending?.Count > 0 is false both when pending is null and when it is empty, so the
        // single-profile call runs only when at least one profile is pending.
        if (pending?.Count > 0) Show("GetUsersActivationProfile", (await auth.GetUsersActivationProfile(pending[0]))?.RoleRef);
        // When the search finds only one project, search.Last() and search[0] are the same
        // project.
        Show("ConfirmIxrolorStaff", await auth.ConfirmIxrolorStaff(search.Last().ProjectId));
        Show("AddDemoUser", (await auth.AddDemoUser("example", "support@ctx-support.test"))?.ProjectName);
        Show("GetUserDemoConnection", (await auth.GetUserDemoConnection(new ctxActivationRequest
        { EmailAddress = "support@ctx-support.test", RequestType = "Demo", DemoProjectName = "Example Depot", DemoComments = stamp }, "Support Staff"))?.Select(c => c.ProjectName));
        // cons is kept because the reporting section takes pid's connection string from it.
        var cons = await auth.GetUsersConnections();
        Show("GetUsersConnections", cons?.Select(c => c.ProjectName + " " + c.RoleRef));
        Show("GetUsersProfiles", (await auth.GetUsersProfiles())?.Select(p => p.ProjectName));
        Show("AddUsersGoSession", await auth.AddUsersGoSession(pid, "valroLia"));

        // The API client is built for pid with the token issued at sign-in, and the app key is
        // copied from the auth manager.
        var api = new ctxApplicationApiService(pid, auth.TheUsersToken, null) { AppKey = auth.AppKey };
        Show("GetAllProjectUsersProfiles", (await api.GetAllProjectUsersProfiles(pid))?.Select(p => p.UserName));
        // The reference returned for the new user drives the activation, role update and deletion
        // calls that follow, so all four act on the same user.
        var newRef = await api.AddNewProjectUser("New Driver", "driver@demo-transport.test", new UserAppProfile { ProjectId = pid, valroLia = 1 });
        Show("AddNewProjectUser", newRef);
        Show("AddProjectUserActivation", await api.AddProjectUserActivation(pid, "Activate", newRef));
        Show("GetAllProjectPendingProfiles", (await api.GetAllProjectPendingProfiles(pid))?.Select(p => p.Email));
        Show("UpdateProjectUsersRoles", await api.UpdateProjectUsersRoles(pid, newRef, "Driver"));
        Show("DeleteProjectUser", await api.DeleteProjectUser(new ProjectUser { UserRef = newRef }, pid));
        Show("GetProjectUsers", (await api.GetProjectUsers(pid, "All"))?.Select(u => u.DisplayName));
        var info = await api.GetProjectPublicInfo(pid);
        Show("GetProjectPublicInfo", info?.PublicWeb);
        // info and details are used without a null check. The stamp is written into each value so
        // that the following update call changes what is stored.
        info.PublicWeb = "https://demo-transport.test/" + stamp;
        Show("UpdateProjectPublicInfo", await api.UpdateProjectPublicInfo(info));
        var details = await api.GetProjectDetails(pid);
        Show("GetProjectDetails", details?.MainPhone);
        // stamp.Substring(8) keeps characters 8 to 13, the HHmmss part. For example, 143005 gives
        // "01234 143005".
        details.MainPhone = "01234 " + stamp.Substring(8);
        Show("UpdateProjectDetails", await api.UpdateProjectDetails(details));
        Show("UpdateUserGeneralProfile", await api.UpdateUserGeneralProfile(new UserGeneralProfile { DefTheme = "Dark", DefFontSize = 11 }));
        Show("UpdateUserAppProfile", await api.UpdateUserAppProfile(new UserAppProfile { UserRef = auth.AppUser.UserRef, ProjectId = pid, CTXDesktop = 3, valroLia = 3 }));
        Show("RunSQL", await api.GetDataTableAsync(new ctxLegacyMessage { SQLText = "SELECT COUNT(*) AS Customers FROM ctxCustomers" }, pid));
        // The get comes before the post, so it prints the value stored by the previous run, and
        // the progress call reads the same path afterwards.
        Show("DataRoot get", await api.GetJsnResultFromData("DataRoot/LibraryExample/LastRun"));
        Show("DataRoot post", await api.UpdateObjectOnData(JsonConvert.SerializeObject(new { Run = stamp }), "DataRoot/LibraryExample/LastRun"));
        Show("DataRoot progress", await api.GetProgressResult("DataRoot/LibraryExample/LastRun"));

        // Report administration: procedures and tables on the project's database, the report library.
        var rep = new ctxReporting(cons.First(c => c.ProjectId == pid).ProjectConnectionString);
        Show("Example procedures before", (await rep.GetListOfAllStoredProcs())?.Where(p => p.StartsWith("ExampleTrips")));
        var def = new ctxReportDef { ProcName = "ExampleTrips", ReportParams = "SD,0,From" };
        // The query refers to @SD, matching the SD named first in ReportParams. ProcRunner later
        // passes SD as today's date.
        var query = "SELECT COUNT(*) AS Trips FROM ctxCustomers WHERE @SD IS NOT NULL";
        // The generated procedure text is printed first, then created on the database, then read
        // back with GetProcSQL.
        Show("GetCreateProcSQLFromDefAndQuery", rep.GetCreateProcSQLFromDefAndQuery(def, query, false));
        Show("CreateProcFromDefAndQuery", await rep.CreateProcFromDefAndQuery(def, query, false) + " " + def.ProcName);
        Show("GetProcSQL", await rep.GetProcSQL(def.ProcName, true));
        Show("ProcRunner", await api.GetDataTableFromProcAsync(new ProcRunner { ProcName = def.ProcName, ParamList = new List<SimpleParam>
        { new SimpleParam { ParamName = "SD", ParamType = "date", ParamValue = DateTime.Today } } }, pid));
        Show("CreateReportingTable", await rep.CreateReportingTable("ExampleReports"));
        // The two awaits run left to right within one expression, so DoesTableExist reports the
        // state after the delete.
        Show("DeleteTable", await rep.DeleteTable("ExampleReports") + " " + await rep.DoesTableExist("ExampleReports"));
        Show("CreateDefaultMailingLists", await rep.CreateDefaultMailingLists());
        Show("CreateDefaultMailingListsRecordReports", await rep.CreateDefaultMailingListsRecordReports());
        Show("CreateDefaultMailingListsForWorkspaces", await rep.CreateDefaultMailingListsForWorkspaces());
        Show("CreateDefaultVehicleExpiryList", await rep.CreateDefaultVehicleExpiryList());
        Show("CreateTestTodayItems", await rep.CreateTestTodayItems());
        var lib = await rep.LoadAllReportsCloud(api.GetAppClient(), pid);
        Show("LoadAllReportsCloud", lib?.AllReportDefs.Select(r => r.ReportName + " " + r.ProcName));
        var libDef = lib.AllReportDefs[0];
        // Deleting the first library report's procedure before running the report sends
        // RunCtxReport down its missing-procedure path.
        Show("DeleteProc", await rep.DeleteProc(libDef.ProcName));
        // MissingProcs may be null, in which case an empty list is joined instead.
        Show("RunCtxReport", (await rep.RunCtxReport(libDef, null))?.Rows.Count + " missing: " + string.Join(", ", rep.MissingProcs ?? new List<string>()));
        // The tasks fetched from the cloud for the missing procedures are executed next, and then
        // the same report is run a second time.
        var tasks = await rep.GetMissingProcsFromCloud(api.GetAppClient(), pid);
        Show("GetMissingProcsFromCloud", tasks?.Select(t => t.ctxTaskType));
        Show("ExcecuteListOfTasks", await rep.ExcecuteListOfTasks(tasks));
        Show("RunCtxReport", (await rep.RunCtxReport(libDef, null))?.Rows.Count);
        Show("Reporting errors", rep.MyErrors);

        // Live messaging.
        var go = new galretiaGoSignalRService(auth.TheUsersToken);
        var received = new List<string>();
        // The handler is attached before ConnectAsync, so any message that arrives from the moment
        // of connection is collected.
        go.NewMessageReceived += (s, m) => received.Add(m.Messagename + ": " + m.Message);
        Show("ConnectAsync", await go.ConnectAsync(pid, "Office") + " " + go.LastError);
        Show("GetOfficeMessageHistory", (await go.GetOfficeMessageHistory(pid, DateTime.Today))?.Select(m => m.Message));
        Show("JoinGroup", await go.JoinGroup("Drivers"));
        Show("SendMessageAsync", await go.SendMessageAsync(new ctxGoMessage { Messagename = "Chat", Message = "Hello " + stamp }));
        Show("SendSystemMessageAsync", await go.SendSystemMessageAsync(new ctxGoMessage { Messagename = "Refresh", Message = "Batches " + stamp }));
        Show("LeaveGroup", await go.LeaveGroup("Drivers"));
        Show("GetActiveGoLiveUsers", (await go.GetActiveGoLiveUsers(pid))?.Select(u => u.DisplayName));
        Show("GetAllProjectStaffGoLiveUsers", (await go.GetAllProjectStaffGoLiveUsers(pid))?.Select(u => u.DisplayName));
        Show("GetCachedMessages", (await go.GetCachedMessages(pid))?.Select(m => m.Message));
        Show("GetGroupCachedMessages", (await go.GetGroupCachedMessages(pid, "Office"))?.Select(m => m.Message));
        Show("ClearGroupCachedMessages", await go.ClearGroupCachedMessages(pid, "Office", "Refresh"));
        // The one-second pause gives the messages sent above time to arrive through
        // NewMessageReceived before the list is printed.
        await Task.Delay(1000);
        Show("newMessage received", received);
        await go.Disconnect();

        // Template store: uploads and the maps of the cloud and the local folders.
        var local = dir + "\\Templates";
        // Stamped file names differ on every run, so each run uploads files under new names.
        File.WriteAllText(local + "\\Example " + stamp + ".rtf", @"{\rtf1 Example}");
        File.WriteAllText(local + "\\Letters\\Letter " + stamp + ".rtf", @"{\rtf1 Letter}");
        // The store is given the local Templates folder, which now holds the stamped file and the
        // Letters subfolder.
        var store = new ProjectCloudStorageAPI("Demo Transport", null, local) { AccessToken = auth.TheUsersToken };
        Show("UploadSingleFile", await store.UploadSingleFile(local + "\\Example " + stamp + ".rtf"));
        Show("UploadFolder", await store.UploadFolder(local + "\\Letters"));
        Show("UploadReportTemplates", await store.UploadReportTemplates(local));
        Show("GetCloudFolderMappings", (await store.GetCloudFolderMappings())?.Select(f => f.Name + ": " + string.Join(", ", f.Items.Select(i => i.Name))));
        Show("Storage errors", store.MyErrors);
        var maps = new ProjectLocalStorage();
        // The local mappings are built from the same folder that was uploaded, so they can be
        // compared with the cloud mappings printed above.
        Show("GetLocalStorageMappings", maps.GetLocalStorageMappings(local).Select(f => f.Name + ": " + string.Join(", ", f.Items.Select(i => i.Name))));
        Show("GetLocalFolderMap", maps.GetLocalFolderMap(local));

        // Microsoft 365: the test e-mail and a shared file's bytes.
        var office = new OfficeManager(null)
        {
            OfficeClientId = "7d2f9c4e-5a1b-4c3d-9e8f-0a1b2c3d4e5f", OfficeTennant = "demotransport.example",
            OfficeScopes = new[] { "user.read", "Mail.Send", "Files.ReadWrite" }, CachePath = dir
        };
        // Microsoft 365 signs in with a different account, so fill is switched to demo before
        // ConnectToGraph can open its window.
        fill = new[] { "username", "demo", "password", "demo" };
        Show("ConnectToGraph", await office.ConnectToGraph());
        Show("SendTestEmail", await office.SendTestEmail("support@ctx-support.test"));
        var file = await office.DownloadFileBytes("https://demotransport.example/shared/Shared%20Notes.txt");
        // A null result prints null. Otherwise the bytes are decoded as UTF-8, and a null
        // FileBytes is treated as empty.
        Show("DownloadFileBytes", file == null ? null : file.FileName + " " + System.Text.Encoding.UTF8.GetString(file.FileBytes ?? new byte[0]));
        Show("Office errors", office.MyErrors);
    }
}
