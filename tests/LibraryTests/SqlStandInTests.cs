/*
 * Runs the data, settings and reporting libraries against a live SQL Server database named by
 * VALROLIA_TEST_SQL. xUnit builds the SqlStandIn fixture once for the collection. It brings the
 * system up to date, refreshes the account workspace and creates the LibTestItems table and its
 * procedures. Every class in the collection shares that database state and the fixture's two
 * result flags. DataFactoryDbTests cover connection checks, procedures, parameterised text and
 * batches. SettingsDbTests cover workspace objects, settings loading and upserts, and
 * ReportingDbTests cover report definitions, report runs, success procedures and missing
 * procedures.
 */
using System.Data;
using System.Text.RegularExpressions;
using ctxCore.Models;
using ctxDBS;
using ctxReportingCore;
using telriNex.Models;
using telriNex.ViewModels;
using static ctxCore.CtxModels.ctxConstants;
using static ctxCore.Models.ctxReportingOptions;

// These go through the libraries against the SQL Server stand-in that ./test.sh starts
// (VALROLIA_TEST_SQL). The database is shared with the whole run: rows and objects made here are
// named LibTest* or use ids and dates no job uses. One collection, so transactions never overlap.
[CollectionDefinition("SqlStandIn")]
public class SqlStandIn : ICollectionFixture<SqlStandIn>
{
    /// <summary>
    /// Read when the class is first used; an unset variable gives an empty connection string rather
    /// than null.
    /// </summary>
    public static readonly string Sql = Environment.GetEnvironmentVariable("VALROLIA_TEST_SQL") ?? "";
    public static List<SimpleParam> P(params object[] nv)
        => Enumerable.Range(0, nv.Length / 2).Select(i => new SimpleParam { ParamName = (string)nv[2 * i], ParamValue = nv[2 * i + 1] }).ToList();
    /// <summary>
    /// Runs a query on a fresh DataFactory, blocking on .Result, and returns the first column of
    /// the first row as text. When no row comes back it returns an empty string, and SQL NULL also
    /// reads as empty.
    /// </summary>
    public static string One(string sql, params object[] nv)
        => new DataFactory(Sql).GetDataTableFromSQLAsync(sql, "", P(nv)).Result.Rows.Cast<DataRow>().Select(r => r[0].ToString()).FirstOrDefault() ?? "";
    // The system and account workspaces, made as the program's start makes them.
    public bool Updated, AccountsRefreshed;
    /// <summary>
    /// Constructors can't await, so each step blocks with .Result or .Wait(). The two outcomes are
    /// stored in fields rather than asserted here, so a failed setup shows up in the test that
    /// checks them instead of breaking fixture creation.
    /// </summary>
    public SqlStandIn()
    {
        var mgr = new ctxSettingsManager(new DataFactory(Sql));
        Updated = mgr.UpdateAndCheckSystem().Result;
        AccountsRefreshed = mgr.RefreshWorkspace(new galretiaAccountSQLWorkspace()).Result;
        // LibTestAdd returns SCOPE_IDENTITY() as a result row for the identity tests, and
        // LibTestCount returns its count through the @N OUTPUT parameter. LibTestBump leaves
        // NOCOUNT off.
        new DataFactory(Sql).ExecuteSQLListAsync(new List<string>
        {
            "CREATE TABLE LibTestItems (ItemId bigint IDENTITY(1,1) PRIMARY KEY, Name varchar(50), Qty int)",
            "CREATE PROCEDURE dbo.LibTestAdd @Name varchar(50), @Qty int AS SET NOCOUNT ON INSERT INTO LibTestItems (Name, Qty) VALUES (@Name, @Qty) SELECT SCOPE_IDENTITY()",
            "CREATE PROCEDURE dbo.LibTestFind @Name varchar(50) AS SET NOCOUNT ON SELECT ItemId, Name, Qty FROM LibTestItems WHERE Name LIKE @Name ORDER BY ItemId",
            "CREATE PROCEDURE dbo.LibTestBump @Name varchar(50) AS UPDATE LibTestItems SET Qty = Qty + 1 WHERE Name = @Name",
            "CREATE PROCEDURE dbo.LibTestCount @Name varchar(50), @N int OUTPUT AS SET NOCOUNT ON SELECT @N = COUNT(*) FROM LibTestItems WHERE Name LIKE @Name",
        }).Wait();
    }
}

[Collection("SqlStandIn")]
public class DataFactoryDbTests
{
    [Fact]
    public async Task ConnectionIsTestedAndTablesAndFieldsFound()
    {
        var df = new DataFactory(SqlStandIn.Sql);
        Assert.True(df.TestConnection());
        // The second constructor argument true gives the managed factory. Calling TestConnection
        // on it twice checks that a repeat call still succeeds.
        var managed = new DataFactory(SqlStandIn.Sql, true);
        Assert.True(managed.TestConnection() && managed.TestConnection());
        Assert.True(await df.DoesTableExistAsync("Companies"));
        // The lower-case name must not match, so DoesTableExistAsync is expected to compare the
        // name case-sensitively.
        Assert.False(await df.DoesTableExistAsync("companies"));
        Assert.False(await df.DoesTableExistAsync("LibTestNone"));
        Assert.True(await df.DoesFieldExistAsync("Companies", "CompanyName"));
        Assert.False(await df.DoesFieldExistAsync("Companies", "LibTestNone"));
        // None of the existence probes, including those returning false, counts as an error.
        Assert.Equal(0, df.ErrorCount());
    }

    [Fact]
    public async Task ProceduresReturnIdentityRowsAndOutputOnAManagedConnection()
    {
        var df = new DataFactory(SqlStandIn.Sql, true);
        // Each LibTestAdd returns the new ItemId. The second call is expected to return a + 1,
        // which holds only if no other insert into LibTestItems lands between the two calls.
        long a = await df.RunStoredProcWithIdentityResult("dbo.LibTestAdd", SqlStandIn.P("@Name", "procA", "@Qty", 2));
        Assert.True(a > 0);
        Assert.Equal(a + 1, await df.RunStoredProcWithIdentityResult("dbo.LibTestAdd", SqlStandIn.P("@Name", "procB", "@Qty", 5)));
        // procA starts with Qty 2, so after the bump the find shows procA:3 while procB stays at
        // 5. LIKE 'proc%' catches both rows, and ORDER BY ItemId returns them in insert order.
        Assert.True(await df.ctxRunStoredProcAsync("dbo.LibTestBump", SqlStandIn.P("@Name", "procA")));
        var t = await df.GetDataTableFromProcAsync("dbo.LibTestFind", "Items", SqlStandIn.P("@Name", "proc%"));
        Assert.Equal("Items", t.TableName);
        Assert.Equal(new[] { "procA:3", "procB:5" }, t.Rows.Cast<DataRow>().Select(r => r["Name"] + ":" + r["Qty"]));
        var outp = SqlStandIn.P("@Name", "proc%", "@N", 0);
        // Marks @N as an output parameter. The 0 passed in is overwritten by the procedure with
        // COUNT(*), which is 2 here.
        outp[1].OutputParam = true;
        Assert.Equal(2, await df.RunStoredProcWithResultFromOutputParam("dbo.LibTestCount", outp));
        Assert.Equal(0, df.ErrorCount());
        // A missing procedure gives null rather than throwing, and the server's message becomes
        // the single entry in MyErrors.
        Assert.Null(await df.GetDataTableFromProcAsync("dbo.LibTestNoSuchProc", "x"));
        Assert.Contains("Could not find stored procedure", df.MyErrors.Single());
    }

    [Fact]
    public async Task SqlTextTakesParametersAndReportsRowCounts()
    {
        var df = new DataFactory(SqlStandIn.Sql);
        // The quote in the name travels as a parameter, so it needs no escaping. The trailing
        // SELECT SCOPE_IDENTITY() supplies the returned id.
        long id = await df.RunSQLWithIdentityResult("INSERT INTO LibTestItems (Name, Qty) VALUES (@Name, @Qty); SELECT SCOPE_IDENTITY()", SqlStandIn.P("@Name", "text'A", "@Qty", 1));
        Assert.True(id > 0);
        // ExecuteSQLCommandAsync returns the number of affected rows: 1, for the single matching
        // id.
        Assert.Equal(1, await df.ExecuteSQLCommandAsync("UPDATE LibTestItems SET Qty = @Qty WHERE ItemId = @Id", SqlStandIn.P("@Qty", 7, "@Id", id)));
        var t = await df.GetDataTableFromSQLAsync("SELECT Name, Qty FROM LibTestItems WHERE ItemId = @Id", "", SqlStandIn.P("@Id", id));
        // An empty table name argument leaves the result table named ctResults.
        Assert.Equal("ctResults", t.TableName);
        Assert.Equal("text'A", t.Rows[0]["Name"]);
        // GetOneValueAsync takes no parameters here, so the quote is doubled inside the literal,
        // and the int comes back as the string "7".
        Assert.Equal("7", await df.GetOneValueAsync("SELECT Qty FROM LibTestItems WHERE Name = 'text''A'"));
        Assert.Equal(1, await df.ExecuteCommandSQLAsync("DELETE FROM LibTestItems WHERE Name = 'text''A'"));
        // After the delete no row matches, and the lookup returns an empty string rather than
        // null.
        Assert.Equal("", await df.GetOneValueAsync("SELECT Qty FROM LibTestItems WHERE Name = 'text''A'"));
        Assert.Equal(0, df.ErrorCount());
    }

    [Fact]
    public async Task BatchesRunAsOneOrStatementByStatementUntilOneFails()
    {
        var df = new DataFactory(SqlStandIn.Sql);
        // AddToBatch collects statements in SQLBatch. ExecuteBatchAsOneAsync sends them as one
        // command, returns 2 affected rows in total and then resets the batch to null.
        df.AddToBatch("INSERT INTO LibTestItems (Name, Qty) VALUES ('batch1', 1)");
        df.AddToBatch("INSERT INTO LibTestItems (Name, Qty) VALUES ('batch1', 2)");
        Assert.Equal(2, await df.ExecuteBatchAsOneAsync());
        Assert.Null(df.SQLBatch);
        df.AddToBatch("INSERT INTO LibTestItems (Name, Qty) VALUES ('batch2', 1)");
        df.AddToBatch("INSERT INTO LibTestNone (Name) VALUES ('batch2')");
        df.AddToBatch("INSERT INTO LibTestItems (Name, Qty) VALUES ('batch2', 2)");
        // ExecuteBatchAsListAsync runs the statements in order and stops at the insert into the
        // missing LibTestNone. It returns -99, logs one error and clears the batch. The first
        // batch2 insert stays, as the sum of 1 below shows, and the third never runs.
        Assert.Equal(-99, await df.ExecuteBatchAsListAsync());
        Assert.Null(df.SQLBatch);
        Assert.Equal(1, df.ErrorCount());
        // batch1 sums 1 + 2 = 3, from the two inserts that ran together.
        Assert.Equal("3", SqlStandIn.One("SELECT SUM(Qty) FROM LibTestItems WHERE Name = 'batch1'"));
        Assert.Equal("1", SqlStandIn.One("SELECT SUM(Qty) FROM LibTestItems WHERE Name = 'batch2'"));
    }
}

[Collection("SqlStandIn")]
public class SettingsDbTests
{
    readonly SqlStandIn fx;
    /// <summary>
    /// xUnit injects the shared fixture here, which gives access to its startup results.
    /// </summary>
    public SettingsDbTests(SqlStandIn f) => fx = f;

    /// <summary>
    /// Collects the names of the objects a workspace creates by pulling the quoted name from each
    /// script that starts with IF object_id('...'. A null list from any of the three getters is
    /// skipped, and scripts in another form are ignored.
    /// </summary>
    static IEnumerable<string> Objects(galretiaSQLWorkspace ws)
        => new[] { ws.GetFunctionsSQLList(), ws.GetViewSQLList(), ws.GetProcsSQLList() }.Where(l => l != null).SelectMany(l => l)
            .Select(s => Regex.Match(s, @"^IF object_id\('([^']+)'")).Where(m => m.Success).Select(m => m.Groups[1].Value);

    [Fact]
    public async Task WorkspaceRefreshCreatesEveryObjectAndCanRunAgain()
    {
        // The fixture's system update and account refresh must both have succeeded.
        Assert.True(fx.Updated && fx.AccountsRefreshed);
        var df = new DataFactory(SqlStandIn.Sql);
        Assert.True(await df.DoesTableExistAsync("ctxSystemInfo"));
        foreach (var (tb, fld) in new[] { ("ctxUserPreferences", "App"), ("ctxStaff", "AppProfile"), ("ctCodes", "ForeColorName"), ("Invoices", "OrderNumber"), ("InvoiceLines", "CustomerOrderNumber") })
            Assert.True(await df.DoesFieldExistAsync(tb, fld), tb + "." + fld);
        var names = Objects(new galretiaSystemSQLWorkspace()).Concat(Objects(new galretiaAccountSQLWorkspace())).ToList();
        // More than 30 names guards against the regex matching nothing, which would let the next
        // check pass with no names to test.
        Assert.True(names.Count > 30);
        // object_id gives NULL for a missing object, and One turns that into an empty string. Any
        // name kept by the filter was therefore not created.
        Assert.Empty(names.Where(n => SqlStandIn.One("SELECT object_id(@N)", "@N", n) == ""));
        var mgr = new ctxSettingsManager(df);
        // A second refresh of the system workspace on the filled database must succeed with no
        // errors, so its scripts can be run again.
        Assert.True(await mgr.RefreshWorkspace(new galretiaSystemSQLWorkspace()));
        Assert.Equal(0, mgr.SystemErrorCount());
    }

    [Fact]
    public void SettingsCodesServicesZonesAndRatesLoad()
    {
        var mgr = new ctxSettingsManager(new DataFactory(SqlStandIn.Sql));
        // The checks below read values that must already be in the database after the fixture's
        // setup.
        Assert.True(mgr.LoadStandardSettingsAndCodes(false));
        Assert.Equal(0, mgr.SystemErrorCount());
        Assert.Equal("12", mgr.GetUserSettingValue(ctxUserSettingTypes.PasMembershipMonths));
        // VAT rate codes come back in index order, so only the first three are compared.
        Assert.Equal(new[] { "20", "5", "0" }, mgr.GetCodeList(ctxCodeTypes.ctxSystemVATRates).Select(c => c.ctCode).Take(3));
        Assert.Contains(mgr.AppServices, s => s.ctService == "Dial-a-Ride" && s.Charging && s.BSOG == 1);
        Assert.Contains("North", mgr.AppZones);
        Assert.Equal("Fixed Price", mgr.AllChargeRates[0].ctCode);
        // Standard Mileage must hold its own CodeId as text in Value and have ChargeRates as its
        // parent.
        Assert.Contains(mgr.AllChargeRates, r => r.ctCode == "Standard Mileage" && r.Value == r.CodeId.ToString() && r.ctParent == ctxCodeTypes.ChargeRates);
    }

    [Fact]
    public async Task UpsertsWriteOneRowThatReloads()
    {
        var mgr = new ctxSettingsManager(new DataFactory(SqlStandIn.Sql));
        // With no AppUser set, the update returns false and counts one system error.
        Assert.False(await mgr.UpdateSystemSetting(ctxUserSettingTypes.PasUdef3Name, "no user"));
        Assert.Equal(1, mgr.SystemErrorCount());
        // A fresh manager with the user, staff id 990001 and app name that the first call lacked.
        mgr = new ctxSettingsManager(new DataFactory(SqlStandIn.Sql))
        {
            AppUser = new ProjectUser { UserName = "libtest", UserRef = "libtest-ref", AppProfile = new UserAppProfile { CTXDesktopStaffId = 990001 } },
            CurrentAppName = "valroLia",
        };
        // Each key is written twice. The checks after the loop expect a single row holding
        // "second", so a repeat write must update the row rather than add one.
        foreach (var v in new[] { "first", "second" })
        {
            Assert.True(await mgr.UpdateSystemSetting(ctxUserSettingTypes.PasUdef3Name, v));
            Assert.True(await mgr.UpdateSystemPref(AppPreferencesTypes.valroLiaApplication, v));
        }
        Assert.True(await mgr.LoadAppSettings("ctxUsers"));
        Assert.Single(mgr.AppSettings, s => s.SettingsType == ctxUserSettingTypes.PasUdef3Name);
        Assert.Equal("second", mgr.GetUserSettingValue(ctxUserSettingTypes.PasUdef3Name));
        // Preferences are loaded for the staff id on the profile, and Assert.Single requires
        // exactly one row for it.
        Assert.True(await mgr.LoadUserPrefsForApp(990001));
        var pref = Assert.Single(mgr.AppPrefs);
        Assert.Equal(AppPreferencesTypes.valroLiaApplication, pref.PrefType);
        Assert.Equal("second", mgr.GetUserPreferenceValue(AppPreferencesTypes.valroLiaApplication));
        // Once the version is written, no database update may be reported as needed, and
        // ctxSystem's stored ViewVer must equal RequiredWorkspaceVersion.
        Assert.True(await mgr.SetSystemVersion());
        Assert.False(await mgr.DatabaseUpdateRequired());
        Assert.Equal(ctxSettingsManager.RequiredWorkspaceVersion, (await mgr.LoadctxSystemInfo(new AppSystemInfo { AppName = "ctxSystem" })).ViewVer);
        Assert.Equal(0, mgr.SystemErrorCount());
    }
}

[Collection("SqlStandIn")]
public class ReportingDbTests
{
    /// <summary>
    /// Builds the SD and FD date parameters that the build-invoices report declares, parsing each
    /// string with DateTime.Parse.
    /// </summary>
    static List<ctxParam> Range(string sd, string fd)
        => new List<ctxParam> { new ctxParam { ParamName = "SD", ParamValue = DateTime.Parse(sd) }, new ctxParam { ParamName = "FD", ParamValue = DateTime.Parse(fd) } };

    [Fact]
    public async Task DefinitionsLoadAndTheBuildInvoicesReportRuns()
    {
        var rep = new ctxReporting(SqlStandIn.Sql);
        var defs = (await rep.LoadAllReports()).AllReportDefs;
        Assert.Contains(defs, d => d.ReportType == ctxReportTypes.Letters && d.RecordReportName == "Invoice");
        var build = defs.Single(d => d.ReportType == ctxReportTypes.BuildInvoicesReport);
        Assert.Equal(new[] { "SD", "FD" }, build.ExtractReportParams().Select(p => p.ParamName));
        // The result table takes the definition's WorkingTableName and must have rows for the
        // range, along with every column listed below.
        var t = await rep.RunCtxReport(build, Range("2026-11-01", "2026-11-30"));
        Assert.Equal(build.WorkingTableName, t.TableName);
        Assert.NotEmpty(t.Rows);
        foreach (var c in "Details AccRef Net VAT Gross Nominal Department Objective Subjective VATRate VATDesc ExternalLink1 ExternalLink2 ExternalLink3 CompanyId LineDate".Split(' '))
            Assert.True(t.Columns.Contains(c), c);
        Assert.Equal(0, rep.ctErrorCount);
        // Loading and running the report must leave no procedure recorded as missing.
        Assert.False(rep.AnyMissingProcs());
    }

    [Fact]
    public async Task SuccessProcedureCommitsOrRollsBackInItsTransaction()
    {
        var df = new DataFactory(SqlStandIn.Sql);
        // A trip with an account ref and date no job uses, so that the build-invoices success run
        // over its month touches only this row.
        long trip = await df.RunSQLWithIdentityResult("INSERT INTO Trips (RequestId, PuName, DoName, PuTime, ExternalPrice, AccRef, InvoiceKey, ctStatus) VALUES (0, 'LibTest', 'LibTest', '2001-02-03 10:00', 0, 'LIBTEST', 0, 0); SELECT SCOPE_IDENTITY()", null);
        // Links an invoice line with key 990001 to the trip through ExternalLink1. The success run
        // is then checked to have set the trip's InvoiceKey to 990001.
        await df.ExecuteSQLCommandAsync("INSERT INTO InvoiceLines (InvoiceKey, ExternalLink1, ctStatus) VALUES (990001, @T, 0)", SqlStandIn.P("@T", trip));
        // The procedure changes the trip and then selects from a missing table, so it fails after
        // a change has been made.
        await df.ExecuteCommandSQLAsync("CREATE PROCEDURE dbo.LibTestFailingSuccess @ID bigint AS UPDATE Trips SET InvoiceKey = 1 WHERE JourneyId = @ID SELECT * FROM LibTestNone");
        var rep = new ctxReporting(SqlStandIn.Sql);
        var build = (await rep.LoadAllReports()).AllReportDefs.Single(d => d.ReportType == ctxReportTypes.BuildInvoicesReport);
        Assert.True(await rep.RunCtxSuccessProc(build, Range("2001-02-01", "2001-02-28")));
        Assert.Equal("990001", SqlStandIn.One("SELECT InvoiceKey FROM Trips WHERE JourneyId = @T", "@T", trip));
        Assert.Equal(0, rep.ctErrorCount);
        var failing = new ctxReportDef { SuccessProcName = "dbo.LibTestFailingSuccess" };
        // The failing procedure returns false and counts one error. InvoiceKey is still 990001,
        // not 1, so its UPDATE was rolled back with the transaction.
        Assert.False(await rep.RunCtxSuccessProc(failing, new List<ctxParam> { new ctxParam { ParamName = "ID", ParamValue = trip } }));
        Assert.Equal(1, rep.ctErrorCount);
        Assert.Equal("990001", SqlStandIn.One("SELECT InvoiceKey FROM Trips WHERE JourneyId = @T", "@T", trip));
        // Removes the line and the trip so the shared database keeps no test rows.
        await df.ExecuteSQLCommandAsync("DELETE FROM InvoiceLines WHERE InvoiceKey = 990001 DELETE FROM Trips WHERE JourneyId = @T", SqlStandIn.P("@T", trip));
        Assert.Equal(0, df.ErrorCount());
    }

    [Fact]
    public async Task MissingReportProcedureIsRecordedNotLogged()
    {
        var rep = new ctxReporting(SqlStandIn.Sql);
        // A missing report procedure gives null. Its name is stored in MissingProcs while
        // ctErrorCount stays 0, so missing procedures are tracked apart from errors.
        Assert.Null(await rep.RunCtxReport(new ctxReportDef { ProcName = "dbo.LibTestNoSuchReport", WorkingTableName = "Missing" }, null));
        Assert.True(rep.AnyMissingProcs());
        Assert.Equal(new[] { "dbo.LibTestNoSuchReport" }, rep.MissingProcs);
        Assert.Equal(0, rep.ctErrorCount);
    }
}
