/*
 * Stores report definitions in a SQL Server table named ctxReports and manages the stored
 * procedures behind them: creating both, saving, loading and deleting definitions, running a
 * report procedure into a DataSet and grouping definitions into menus. Every database call shares
 * one SqlConnection through three helpers, DoParamSearchAsync for reads into MyDataSet,
 * ExecuteCommandAsync for writes in a per-command transaction and GetOneValueAsync for scalars,
 * each closing the connection afterwards. Errors are mostly caught into MyErrors, so callers see
 * null, false, empty, zero or a negative code. Procedures missing at run time collect in
 * MissingProcs, which can be posted to a web API for repair tasks.
 */
using ctxCore.Models;
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;

namespace ctxReportingCore
{
    /// <summary>
    /// One instance owns the connection, the last query results and the error and missing-procedure
    /// lists, and its methods read and reset that shared state. Calls on one instance should
    /// therefore be awaited one after another rather than run in parallel.
    /// </summary>
    public class ctxReporting
    {
        public bool IsMixedLocalAndCloud { get; set; }
        private SqlTransaction sharedTrans;
        /// <summary>
        /// Root of the web API used by the cloud methods. Endpoint names are appended directly, so
        /// the value needs its trailing slash. It is read from the ctxReportingBaseUrl application
        /// setting when the type is first used, and a built-in address is used when that setting is
        /// absent. It is static, so assigning it changes it for every instance.
        /// </summary>
        public static string BaseUrl = System.Configuration.ConfigurationManager.AppSettings["ctxReportingBaseUrl"] ?? "https://api.transport-reports.example/api/";
        /// <summary>
        /// Holds names of procedures that DoParamSearchAsync found missing, added by
        /// AddMissingProc. It stays null until the first miss, may hold the same name more than
        /// once and is never cleared here. GetMissingProcsFromCloud sends it as its request body.
        /// </summary>
        public List<string> MissingProcs { get; set; }
        /// <summary>
        /// Record names for which record reports can be defined. A new list is built on each read,
        /// so callers may change the returned list without affecting later reads.
        /// </summary>
        public List<string> SupportedRecordReportRecords
        {
            get
            {
                List<string> l = new List<string>{"Driver","PassAssist", "Passenger", "Organisation", "Run", "VehicleWorksheet"
                                                , "VehicleDaysWorksheet", "ScheduleWorksheet", "ScheduleDaysWorksheet", "DayPlannerWorksheet", "DayPlannerDaysWorksheet"
                                                , "Pupil", "School", "Destination", "Operator", "Contract", "Tender", "Vehicle", "TravelPass", "Fuel", "Invoice", "InvoiceBatch", "Customer"
                                                , "TravelPass", "ctxTravelPass", "Request", "Mapping"
                                                , "NewScheduleWorksheet", "NewScheduleDaysWorksheet", "NewScheduleVehicleWorksheet"
                                                , "StoreDaysWorksheet", "StoreVehicleWorksheet", "CustomerStore", "StoreCollection", "StoreOrder", "FurnitureLabels"};
                // List.Sort with the default string comparer orders the names alphabetically
                // before they are returned.
                l.Sort();
                return l;
            }
        }

        /// <summary>
        /// Workspace names under which general reports can be grouped, built and sorted afresh on
        /// each read like SupportedRecordReportRecords. The defaults created by
        /// CreateDefaultMailingListsForWorkspaces use Passengers, Drivers, Organisations and
        /// PassAssists from this list.
        /// </summary>
        public List<string> SupportedWorspaces
        {
            get
            {
                List<string> l = new List<string> { "Drivers", "PassAssists", "Passengers", "Organisations", "Runs"
                                        ,"PostTrip", "ScratchPad"
                                        ,"Pupils", "Schools", "Destinations","Operators", "Contracts", "Tenders", "Vehicles", "TravelPasses"
                                        , "ctxAccount", "Invoices", "Customers"
                                        , "CustomerStore", "StoreCollections", "Furniture"
                                        , "RegularManager"};
                l.Sort();
                return l;
            }
        }

        /// <summary>
        /// Returns the names of stored procedures in the connected database, read through
        /// DoParamSearchAsync into the shared ctResults table. An empty list means none were found
        /// or the query failed inside DoParamSearchAsync, whose error is then in MyErrors. Null
        /// means an exception reached this method's own catch.
        /// </summary>
        public async Task<List<string>> GetListOfAllStoredProcs()
        {
            try
            {
                ctxReports crep = new ctxReports();
                // In SysObjects, xType 'P' selects stored procedures, the category = 0 condition
                // leaves out objects with a non-zero category value, and ordering by name gives an
                // alphabetical list.
                string sql = "select name from SysObjects where (xType='P') AND (category = 0) order by name";
                List<string> lst = new List<string>();
                SqlCommand cmd = new SqlCommand(sql, this.ctConn);
                // An empty table name makes DoParamSearchAsync use its default table ctResults,
                // which the loop below reads. Any earlier ctResults table is replaced.
                var ans = await DoParamSearchAsync("", cmd);
                // DoParamSearchAsync returns the row count, or -98 or -99 on failure. Only a
                // positive count means there are rows to read.
                if (ans > 0)
                {
                    for (int i = 0; i <= MyDataSet.Tables["ctResults"].Rows.Count - 1; i++)
                    {
                        // Rows with a NULL name are skipped rather than added as empty strings.
                        if (Convert.IsDBNull(MyDataSet.Tables["ctResults"].Rows[i]["name"]) == false)
                        {
                            lst.Add(Convert.ToString(MyDataSet.Tables["ctResults"].Rows[i]["name"]));
                        }

                    }
                }
                return lst;
            }
            catch (Exception ex)
            {
                AddError(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Returns the stored text of a database object, usually its CREATE PROCEDURE statement, or
        /// an empty string when the name is unknown or the lookup fails. With ExtractSelect true it
        /// drops everything up to and including the first AS, which for procedures built by
        /// CreateProcFromDefAndQuery leaves the query body.
        /// </summary>
        public async Task<string> GetProcSQL(string procName, bool ExtractSelect)
        {
            try
            {
                // OBJECT_DEFINITION yields NULL for an unknown name, and GetOneValueAsync turns
                // that DBNull into an empty string, so no separate null handling is needed here.
                string sql = "SELECT OBJECT_DEFINITION (OBJECT_ID(@procName))";
                SqlCommand cmd = new SqlCommand(sql, ctConn);
                cmd.Parameters.Add(new SqlParameter("@procName", (object)procName ?? DBNull.Value));
                sql = await GetOneValueAsync(cmd);
                // getAfterWord matches the first case-sensitive occurrence of the two letters AS
                // anywhere in the text, and the cut point is wherever they first appear. Example:
                // "CREATE PROCEDURE x @SD Date AS SELECT 1" becomes " SELECT 1".
                if (ExtractSelect && !string.IsNullOrEmpty(sql))
                {
                    sql = getAfterWord(sql, "AS");
                }
                return sql;
            }
            catch (Exception ex)
            {
                AddError(ex.Message);
                return "";
            }
        }

        /// <summary>
        /// Builds the fixed catalogue of parameter codes a report definition may use. Each entry
        /// gives the SQL type of the procedure parameter it produces, an example entry and a
        /// description. The list is rebuilt on every call, nothing here consults the database, and
        /// entries keep the order in which they are added.
        /// </summary>
        public List<ctxSupportedParam> GetListOfSupportedParams()
        {
            try
            {
                List<ctxSupportedParam> x = new List<ctxSupportedParam>();
                ctxSupportedParam xx = new ctxSupportedParam();
                // Each SyntaxExample has the form code,number,label. The definitions created later
                // in this class use the same form, joining several entries with | as in
                // "SD,0,Start Date|FD,0,Finish Date".
                xx.ParamName = "SD";
                xx.ParamType = "Date";
                xx.SyntaxExample = "SD,0,Start Date";
                xx.Info = "When used a date parameter is passed to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "FD";
                xx.ParamType = "Date";
                xx.SyntaxExample = "FD,0,Finish Date";
                xx.Info = "When used a date parameter is passed to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "SC";
                xx.ParamType = "DateTime";
                xx.SyntaxExample = "SC,0,Start Date";
                xx.Info = "When used a datetime parameter is passed to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "FC";
                xx.ParamType = "DateTime";
                xx.SyntaxExample = "FC,0,Finish Date";
                xx.Info = "When used a datetime parameter is passed to the procedure";
                x.Add(xx);

                // Some examples append a suffix to the two-letter code, such as DS1 here and ZNPU
                // below, while ParamName keeps just the code.
                xx = new ctxSupportedParam();
                xx.ParamName = "DS";
                xx.ParamType = "varchar(50)";
                xx.SyntaxExample = "DS1,0,Start Date";
                xx.Info = "When used with SD datetime parameter is passed to the procedure as a formatted string dd/MM/yyyy";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "DF";
                xx.ParamType = "string";
                xx.SyntaxExample = "DF1,0,Finish Date";
                xx.Info = "When used with FD datetime parameter is passed to the procedure as a formatted string dd/MM/yyyy";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "DT";
                xx.ParamType = "DateTime";
                xx.SyntaxExample = "DT1,0,Select Date";
                xx.Info = "When used a datetime parameter is passed to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "ST";
                xx.ParamType = "Time";
                xx.SyntaxExample = "ST,0,Start Time";
                xx.Info = "When used a time parameter is passed to the procedure with no date ";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "FT";
                xx.ParamType = "Time";
                xx.SyntaxExample = "FT,0,Finish Time";
                xx.Info = "When used a time parameter is passed to the procedure with no date ";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "ST";
                xx.ParamType = "Time";
                xx.SyntaxExample = "ST,0,Start Time";
                xx.Info = "When used a time parameter is passed to the procedure with no date ";
                x.Add(xx);

                // RunCtxReport, RunCtxSuccessProc and both procedure builders skip PP entries, so
                // they never become parameters of a stored procedure call or declaration.
                xx = new ctxSupportedParam();
                xx.ParamName = "PP";
                xx.ParamType = "VarChar(5)";
                xx.SyntaxExample = "PP,0,JourneyId";
                xx.Info = "This param type is used for sub report filters and is ignored by stored proc building - it should be added to the sub report";
                x.Add(xx);

                // UD and ID are the two codes described for record reports. Their value comes from
                // the record the report is run against rather than from user input, and the
                // record-report defaults in CreateDefaultMailingListsRecordReports rely on ID.
                xx = new ctxSupportedParam();
                xx.ParamName = "UD";
                xx.ParamType = "bigint";
                xx.SyntaxExample = "UD,0,UserId";
                xx.Info = "When used with 'Record Reports' the records UserId is passed to the procedure ";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "ID";
                xx.ParamType = "bigint";
                xx.SyntaxExample = "ID,0,RecordId";
                xx.Info = "When used with 'Record Reports' the records ID is passed to the procedure ";
                x.Add(xx);

                // For SE the middle number of the entry carries meaning: in the example, 163 is
                // the setting type whose values are offered.
                xx = new ctxSupportedParam();
                xx.ParamName = "SE";
                xx.ParamType = "varchar(50)";
                xx.SyntaxExample = "SE,163,Setting";
                xx.Info = "Takes a setting value code type value 163 is the setting type, the number in brackets in system settings ";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "ZN";
                xx.ParamType = "varchar(50)";
                xx.SyntaxExample = "ZNPU,0,Pick Up Zone";
                xx.Info = "Passes a selected zone as a string to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "SN";
                xx.ParamType = "varchar(50)";
                xx.SyntaxExample = "SN,0,Service Name";
                xx.Info = "Passes a selected service name as a string to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "SV";
                xx.ParamType = "bigint";
                xx.SyntaxExample = "SV,0,Service";
                xx.Info = "Passes the selected ServiceId as an integer to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "VE";
                xx.ParamType = "bigint";
                xx.SyntaxExample = "VE,0,Vehicle";
                xx.Info = "Passes the selected VehNo as an integer to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "VN";
                xx.ParamType = "varchar(50)";
                xx.SyntaxExample = "VN,0,Vehicle Name";
                xx.Info = "Passes a selected vehicle name as a string to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "VR";
                xx.ParamType = "varchar(50)";
                xx.SyntaxExample = "VR,0,RegNo";
                xx.Info = "Passes a selected vehicle RegNo as a string to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "CD";
                xx.ParamType = "varchar(50)";
                xx.SyntaxExample = "CD,1,Purpose";
                xx.Info = "Passes a selected code value as a string to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "CO";
                xx.ParamType = "varchar(50)";
                xx.SyntaxExample = "CO,1,Company";
                xx.Info = "Passes a selected company name";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "CI";
                xx.ParamType = "bigint";
                xx.SyntaxExample = "CI,1,Company";
                xx.Info = "Passes a selected company id as an integer";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "CN";
                xx.ParamType = "int";
                xx.SyntaxExample = "CN,1,Purpose";
                xx.Info = "Passes a selected code index as an integer to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "RT";
                xx.ParamType = "int";
                xx.SyntaxExample = "RT,1,Sched";
                xx.Info = "Passes selected ScheduleType,  as an int to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "ND";
                xx.ParamType = "float";
                xx.SyntaxExample = "ND,1,Price";
                xx.Info = "Passes the entered number, the ND with decimal point,  as an float to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "NR";
                xx.ParamType = "bigint";
                xx.SyntaxExample = "NR,1,Count";
                xx.Info = "Passes the entered number, the NR has to be an integer,  as an bigint to the procedure";
                x.Add(xx);

                xx = new ctxSupportedParam();
                xx.ParamName = "NS";
                xx.ParamType = "int";
                xx.SyntaxExample = "NS,1,Status";
                xx.Info = "Passes the entered number, the NS has to be an integer,  as an int to the procedure";
                x.Add(xx);

                // ?? is the catch-all described for any code that is not one of the codes above.
                // Its example uses BOB as such a code, and the entered value is passed as text.
                xx = new ctxSupportedParam();
                xx.ParamName = "??";
                xx.ParamType = "varchar(50)";
                xx.SyntaxExample = "BOB,1,Purpose";
                xx.Info = "Passes the entered text, the ?? can be anything thats not another parm type (not ??),  as a string to the procedure";
                x.Add(xx);




                return x;
            }
            catch (Exception ex)
            {
                string st = ex.Message;
                return null;
            }
        }

        /// <summary>
        /// Runs the stored procedure named by def.ProcName with the given parameters and returns
        /// the filled table named def.WorkingTableName. It returns null when def is null, when the
        /// call fails or when an exception is caught. A missing procedure is also recorded in
        /// MissingProcs by DoParamSearchAsync.
        /// </summary>
        public async Task<DataTable> RunCtxReport(ctxReportDef def, List<ctxParam> TheParams)
        {
            try
            {
                // Clearing MyDataSet makes DoParamSearchAsync start a fresh DataSet, so the
                // returned table is never left over from an earlier query with the same table
                // name.
                MyDataSet = null;
                if (def == null)
                {
                    return null;
                }
                SqlCommand cmd = new SqlCommand(def.ProcName, ctConn);
                cmd.CommandType = CommandType.StoredProcedure;
                if (TheParams != null)
                {
                    foreach (ctxParam p in TheParams)
                    {
                        // PP parameters are sub-report filters that the procedures generated here
                        // do not declare, and SQL Server rejects a call that names a parameter the
                        // procedure lacks.
                        if (p.ParamName != "PP")
                        {
                            // Each value is bound as @ParamName, so ParamName must match a
                            // parameter declared in the procedure; a ParamName of SD, for example,
                            // binds @SD.
                            cmd.Parameters.Add(new SqlParameter("@" + p.ParamName, p.ParamValue));
                        }

                    }
                }

                // The table is looked up by name. After a failed fill no such table exists, the
                // DataTableCollection indexer returns null, and that null is what the caller
                // receives.
                await DoParamSearchAsync(def.WorkingTableName, cmd);
                return MyDataSet.Tables[def.WorkingTableName];

            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Runs the definition's SuccessProcName procedure with the same parameter rules as
        /// RunCtxReport and reports whether it ran without a recorded failure.
        /// </summary>
        public async Task<bool> RunCtxSuccessProc(ctxReportDef def, List<ctxParam> TheParams)
        {
            try
            {
                bool ans = true;
                // CreateCommand opens the shared connection before ExecuteCommandAsync runs. If
                // that open fails, cmd is null and the next line throws into this method's catch,
                // which gives false.
                SqlCommand cmd = CreateCommand(def.SuccessProcName);
                cmd.CommandType = CommandType.StoredProcedure;
                if (TheParams != null)
                {
                    foreach (ctxParam p in TheParams)
                    {
                        if (p.ParamName != "PP")
                        {
                            cmd.Parameters.Add(new SqlParameter("@" + p.ParamName, p.ParamValue));
                        }

                    }
                }
                // ExecuteNonQuery returns -1 for a procedure that reports no row count, for
                // example one using SET NOCOUNT ON, and ExecuteCommandAsync also returns -1 after
                // a rollback. Comparing the error count before and after tells these apart. With 3
                // errors before and 4 after, -1 means failure; with 3 before and 3 after, -1 is a
                // normal result and ans stays true.
                int errCount = ctErrorCount;
                var n = await ExecuteCommandAsync(cmd);
                if (n == -1 && ctErrorCount > errCount)
                { ans = false; }
                // -2 means the rollback itself failed, which is always treated as failure.
                if (n == -2)
                { ans = false; }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Sorts definitions into four menu lists: record reports, general workspace reports,
        /// build-invoices reports and today-items reports. The first two are grouped on three
        /// levels and give one menu item per distinct combination; the last two are grouped by menu
        /// name only. GroupBy keeps the order in which keys first appear, so menu order follows the
        /// input order, which LoadAllReports sorts in SQL.
        /// </summary>
        public ctxReportMenus GetCtxReportMenus(List<ctxReportDef> reps)
        {
            try
            {
                ctxReportMenus reportMenus = new ctxReportMenus();
                // For a null or empty list none of the four menu lists is assigned here, so they
                // keep whatever the ctxReportMenus constructor gives them.
                if (reps != null)
                {
                    if (reps.Count > 0)
                    {
                        reportMenus.RecordReportMenus = new List<ctxReportMenuItem>();
                        ctxReportMenuItem menuItem;

                        // Record reports are those with a RecordReportName other than the empty
                        // string, excluding the two special types handled further down. A null
                        // RecordReportName also passes this test. The anonymous ReportType
                        // property here holds the RecordReportName key, not a report type.
                        foreach (var RecRep in reps.Where(d => d.RecordReportName != "" && d.ReportType != ctxReportingOptions.ctxReportTypes.BuildInvoicesReport && d.ReportType != ctxReportingOptions.ctxReportTypes.TodaysItemsReport)
                                                    .GroupBy(d => d.RecordReportName)
                                                    .Select(g => new { ReportType = g.Key, items = g })
                                 )
                        {
                            // Within one record name, reports are split by MenuName.
                            foreach (var Rtypes in RecRep.items.GroupBy(dff => dff.MenuName)
                                                       .Select(gr => new { Menu = gr.Key, items = gr }))
                            {
                                // Within one menu, reports are split again by ReportType, and in
                                // this anonymous type Menu holds the ReportType key. Example:
                                // three Passenger reports, two under menu Mailing Lists with the
                                // same type and one under menu Letters, give two menu items
                                // holding two reports and one report.
                                foreach (var items in Rtypes.items.GroupBy(xxf => xxf.ReportType)
                                                              .Select(grt => new { Menu = grt.Key, items = grt }))
                                {
                                    menuItem = new ctxReportMenuItem();
                                    menuItem.MenuName = Rtypes.Menu;
                                    // Every report in the group shares the record name, but
                                    // WorkspaceName is taken from the first report only.
                                    menuItem.RecordReportsName = items.items.First().RecordReportName;
                                    menuItem.WorkspaceName = items.items.First().WorkspaceName;
                                    menuItem.ReportType = items.Menu;
                                    menuItem.Reports = items.items.ToList();

                                    reportMenus.RecordReportMenus.Add(menuItem);
                                }
                            }



                        }

                        // General reports are the remaining ordinary types with an empty
                        // RecordReportName. They are grouped first by WorkspaceName, held in the
                        // anonymous ReportType property, then by MenuName and ReportType as above.
                        // Reports with an empty WorkspaceName form one group under that empty key.
                        reportMenus.GeneralReportsMenus = new List<ctxReportMenuItem>();
                        foreach (var wsRep in reps.Where(d => d.RecordReportName == "" && d.ReportType != ctxReportingOptions.ctxReportTypes.BuildInvoicesReport && d.ReportType != ctxReportingOptions.ctxReportTypes.TodaysItemsReport)
                                                    .GroupBy(d => d.WorkspaceName)
                                                    .Select(g => new { ReportType = g.Key, items = g })
                                 )
                        {
                            foreach (var Rtypes in wsRep.items.GroupBy(dff => dff.MenuName)
                                                        .Select(gr => new { Menu = gr.Key, items = gr }))
                            {
                                foreach (var items in Rtypes.items.GroupBy(xxf => xxf.ReportType)
                                                              .Select(grt => new { Menu = grt.Key, items = grt }))
                                {
                                    menuItem = new ctxReportMenuItem();
                                    menuItem.MenuName = Rtypes.Menu;
                                    menuItem.RecordReportsName = items.items.First().RecordReportName;
                                    menuItem.WorkspaceName = items.items.First().WorkspaceName;
                                    menuItem.ReportType = items.Menu;
                                    menuItem.Reports = items.items.ToList();


                                    reportMenus.GeneralReportsMenus.Add(menuItem);
                                }
                            }

                        }


                        reportMenus.BuildInvoicesMenu = new List<ctxReportMenuItem>();
                        // Build-invoices reports ignore record and workspace names and form one
                        // menu item per MenuName. The item's record name, workspace name and
                        // report type come from the first report of the group.
                        foreach (var rep in reps.Where(d => d.ReportType == ctxReportingOptions.ctxReportTypes.BuildInvoicesReport)
                                                    .GroupBy(d => d.MenuName)
                                                    .Select(g => new { Menu = g.Key, items = g }))
                        {
                            menuItem = new ctxReportMenuItem();
                            menuItem.MenuName = rep.Menu;
                            menuItem.RecordReportsName = rep.items.First().RecordReportName;
                            menuItem.WorkspaceName = rep.items.First().WorkspaceName;
                            menuItem.ReportType = rep.items.First().ReportType;
                            menuItem.Reports = rep.items.ToList();

                            reportMenus.BuildInvoicesMenu.Add(menuItem);
                        }

                        reportMenus.TodayItemsMenus = new List<ctxReportMenuItem>();
                        // Today-items reports are grouped the same way as build-invoices reports,
                        // one menu item per MenuName.
                        foreach (var rep in reps.Where(d => d.ReportType == ctxReportingOptions.ctxReportTypes.TodaysItemsReport)
                                                    .GroupBy(d => d.MenuName)
                                                    .Select(g => new { Menu = g.Key, items = g }))
                        {
                            menuItem = new ctxReportMenuItem();
                            menuItem.MenuName = rep.Menu;
                            menuItem.RecordReportsName = rep.items.First().RecordReportName;
                            menuItem.WorkspaceName = rep.items.First().WorkspaceName;
                            menuItem.ReportType = rep.items.First().ReportType;
                            menuItem.Reports = rep.items.ToList();

                            reportMenus.TodayItemsMenus.Add(menuItem);
                        }




                    }
                }
                return reportMenus;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Maps one ctxReports row to a ctxReportDef and gives every NULL column a default: empty
        /// string for text, zero for numbers, false for IsSubReport and the current local time for
        /// the two dates. A row whose ReportId is NULL yields null. A row lacking one of the
        /// expected columns throws into the catch, which records the error and also yields null.
        /// </summary>
        private ctxReportDef BuildReportDef(DataRow rw)
        {
            try
            {
                if (rw == null)
                {
                    return null;
                }
                ctxReportDef rep = null;
                if (Convert.IsDBNull(rw["ReportId"]) == false)
                {
                    rep = new ctxReportDef();
                    if (Convert.IsDBNull(rw["ReportId"]) == false)
                    {
                        rep.ReportId = Convert.ToInt64(rw["ReportId"]);
                    }
                    else
                    {
                        rep.ReportId = 0;
                    }
                    if (Convert.IsDBNull(rw["ReportType"]) == false)
                    {
                        // The stored integer is cast straight to the enum. A number with no named
                        // member still produces that numeric enum value rather than an error.
                        rep.ReportType = (ctxReportingOptions.ctxReportTypes)Convert.ToInt32(rw["ReportType"]);
                    }
                    else
                    {
                        rep.ReportType = 0;
                    }
                    if (Convert.IsDBNull(rw["MenuName"]) == false)
                    {
                        rep.MenuName = Convert.ToString(rw["MenuName"]);
                    }
                    else
                    {
                        rep.MenuName = "";
                    }

                    if (Convert.IsDBNull(rw["ReportName"]) == false)
                    {
                        rep.ReportName = Convert.ToString(rw["ReportName"]);
                    }
                    else
                    {
                        rep.ReportName = "";
                    }
                    if (Convert.IsDBNull(rw["ReportFileName"]) == false)
                    {
                        rep.ReportFileName = Convert.ToString(rw["ReportFileName"]);
                    }
                    else
                    {
                        rep.ReportFileName = "";
                    }
                    if (Convert.IsDBNull(rw["RecordReportName"]) == false)
                    {
                        rep.RecordReportName = Convert.ToString(rw["RecordReportName"]);
                    }
                    else
                    {
                        rep.RecordReportName = "";
                    }
                    if (Convert.IsDBNull(rw["WorkspaceName"]) == false)
                    {
                        rep.WorkspaceName = Convert.ToString(rw["WorkspaceName"]);
                    }
                    else
                    {
                        rep.WorkspaceName = "";
                    }
                    if (Convert.IsDBNull(rw["ParentReportName"]) == false)
                    {
                        rep.ParentReportName = Convert.ToString(rw["ParentReportName"]);
                    }
                    else
                    {
                        rep.ParentReportName = "";
                    }
                    if (Convert.IsDBNull(rw["IsSubReport"]) == false)
                    {
                        rep.IsSubReport = Convert.ToBoolean(rw["IsSubReport"]);
                    }
                    else
                    {
                        rep.IsSubReport = false;
                    }
                    if (Convert.IsDBNull(rw["WorkingTableName"]) == false)
                    {
                        rep.WorkingTableName = Convert.ToString(rw["WorkingTableName"]);
                    }
                    else
                    {
                        rep.WorkingTableName = "";
                    }
                    if (Convert.IsDBNull(rw["ProcName"]) == false)
                    {
                        rep.ProcName = Convert.ToString(rw["ProcName"]);
                    }
                    else
                    {
                        rep.ProcName = "";
                    }

                    if (Convert.IsDBNull(rw["SuccessProcName"]) == false)
                    {
                        rep.SuccessProcName = Convert.ToString(rw["SuccessProcName"]);
                    }
                    else
                    {
                        rep.SuccessProcName = "";
                    }
                    if (Convert.IsDBNull(rw["ReportParams"]) == false)
                    {
                        rep.ReportParams = Convert.ToString(rw["ReportParams"]);
                    }
                    else
                    {
                        rep.ReportParams = "";
                    }
                    if (Convert.IsDBNull(rw["SuccessParams"]) == false)
                    {
                        rep.SuccessParams = Convert.ToString(rw["SuccessParams"]);
                    }
                    else
                    {
                        rep.SuccessParams = "";
                    }
                    if (Convert.IsDBNull(rw["CtId"]) == false)
                    {
                        rep.CtId = Convert.ToString(rw["CtId"]);
                    }
                    else
                    {
                        rep.CtId = "";
                    }
                    if (Convert.IsDBNull(rw["ctStatus"]) == false)
                    {
                        rep.ctStatus = Convert.ToInt64(rw["ctStatus"]);
                    }
                    else
                    {
                        rep.ctStatus = 0;
                    }
                    if (Convert.IsDBNull(rw["DateCreated"]) == false)
                    {
                        rep.DateCreated = Convert.ToDateTime(rw["DateCreated"]);
                    }
                    else
                    {
                        // A NULL date becomes the time of loading, so saving such a definition
                        // back writes that time into the column.
                        rep.DateCreated = DateTime.Now;
                    }
                    if (Convert.IsDBNull(rw["LastEdit"]) == false)
                    {
                        rep.LastEdit = Convert.ToDateTime(rw["LastEdit"]);
                    }
                    else
                    {
                        rep.LastEdit = DateTime.Now;
                    }
                    if (Convert.IsDBNull(rw["ctStaff"]) == false)
                    {
                        rep.ctStaff = Convert.ToString(rw["ctStaff"]);
                    }
                    else
                    {
                        rep.ctStaff = "";
                    }
                    if (Convert.IsDBNull(rw["ReportNotes"]) == false)
                    {
                        rep.ReportNotes = Convert.ToString(rw["ReportNotes"]);
                    }
                    else
                    {
                        rep.ReportNotes = "";
                    }
                }
                // rep is still null here when ReportId was NULL.
                return rep;

            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Runs each task's three SQL strings in the order pre-task, task, post-task, and skips any
        /// that are null or empty. Each string is its own command in its own committed transaction,
        /// so an SQL error in one step neither undoes earlier steps nor stops later ones; the error
        /// goes to MyErrors. Returns false only for a null list or when an exception escapes, for
        /// example from a null task entry, which also stops the remaining tasks.
        /// </summary>
        public async Task<bool> ExcecuteListOfTasks(List<ctxSystemTask> tsks)
        {
            try
            {
                bool ans = true;
                if (tsks == null)
                {
                    return false;
                }
                foreach (ctxSystemTask t in tsks)
                {
                    if (string.IsNullOrEmpty(t.preTaskSQL) == false)
                    {
                        SqlCommand cmd = CreateCommand(t.preTaskSQL);
                        await ExecuteCommandAsync(cmd);
                    }
                    if (string.IsNullOrEmpty(t.TaskSQL) == false)
                    {
                        SqlCommand cmd = CreateCommand(t.TaskSQL);
                        await ExecuteCommandAsync(cmd);
                    }
                    if (string.IsNullOrEmpty(t.postTaskSQL) == false)
                    {
                        SqlCommand cmd = CreateCommand(t.postTaskSQL);
                        await ExecuteCommandAsync(cmd);
                    }
                }

                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Posts the current MissingProcs names as a JSON array to the ctxReportingGetMissingProcs
        /// endpoint for the given project and returns the tasks the API sends back. It returns null
        /// for a null client, for a non-success status (recorded as DownloadFailed with the reason
        /// phrase) or for an exception.
        /// </summary>
        public async Task<List<ctxSystemTask>> GetMissingProcsFromCloud(HttpClient client, string ProjectId)
        {
            try
            {
                if(client == null) { return null; }
                List<ctxSystemTask> Tasks = null;
                // ProjectId is concatenated into the query string as given, without URL encoding.
                string uri = BaseUrl+ "ctxReportingGetMissingProcs?ProjectId="+ProjectId;
                // A null MissingProcs list serializes to the JSON literal null.
                string jsonsent = JsonConvert.SerializeObject(this.MissingProcs, new JsonSerializerSettings());
                HttpContent CONTENT = new StringContent(jsonsent, Encoding.UTF8, "application/json");
                var uriToUse = new Uri(uri);
                HttpResponseMessage resp = await client.PostAsync(uriToUse, CONTENT);
                if (resp.IsSuccessStatusCode)
                {
                    string UserJSON = await resp.Content.ReadAsStringAsync();
                    // The body is expected to be a JSON array of ctxSystemTask, and an empty body
                    // deserializes to null.
                    Tasks = JsonConvert.DeserializeObject<List<ctxSystemTask>>(UserJSON);
                }
                else
                {
                    this.AddError("DownloadFailed " + resp.ReasonPhrase);
                }

                return Tasks;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Fetches all report definitions for a project from the ctxReportingGetAllReports endpoint
        /// and wraps them in a new ctxReports. Returns null for a null client, a non-success
        /// status, an exception, or a body that deserializes to null.
        /// </summary>
        public async Task<ctxReports> LoadAllReportsCloud(HttpClient client, string ProjectId)
        {

            try
            {
                if (client == null) { return null; }
                ctxReports reps = null;
                string uri = BaseUrl+ "ctxReportingGetAllReports?ProjectId="+ProjectId; 
                var uriToUse = new Uri(uri);
                HttpResponseMessage resp = await client.GetAsync(uriToUse);
                if (resp.IsSuccessStatusCode)
                {
                    string UserJSON = await resp.Content.ReadAsStringAsync();
                    var RepDefs = JsonConvert.DeserializeObject<List<ctxReportDef>>(UserJSON);
                    // A body of null leaves reps null rather than giving an empty collection.
                    if(RepDefs != null) { reps = new ctxReports(); reps.AllReportDefs = RepDefs; }
                }
                else
                {
                    this.AddError("DownloadFailed " + resp.ReasonPhrase);
                }

                return reps;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Loads the definitions from the local ctxReports table through DoParamSearchAsync and
        /// BuildReportDef. If the query fails, the returned ctxReports has no definitions added;
        /// null comes only from an exception caught here.
        /// </summary>
        public async Task<ctxReports> LoadAllReports()
        {
            try
            {
                ctxReports reps = new ctxReports();
                string sql = "";

                sql = "SELECT    ReportId, ReportName, ReportFileName, RecordReportName, WorkspaceName, ReportType, MenuName, ParentReportName, IsSubReport, WorkingTableName, ProcName, SuccessProcName, ReportParams, SuccessParams, CtId, ctStatus, DateCreated, LastEdit, ctStaff, ReportNotes";
                sql += " FROM    ctxReports";
                // Only rows with ctStatus below 50 are loaded. The default report queries below
                // apply the same ctStatus < 50 test to their own tables.
                sql += " WHERE    (ctStatus < 50)";
                // This ordering carries through to GetCtxReportMenus, whose grouping keeps the
                // order in which keys are first seen.
                sql += " ORDER BY RecordReportName, ReportType, MenuName, ReportName, IsSubReport";
                SqlCommand cmd = CreateCommand(sql);
                long ans = await DoParamSearchAsync("", cmd);
                if (ans > 0)
                {
                    for (int i = 0; i <= MyDataSet.Tables["ctResults"].Rows.Count - 1; i++)
                    {
                        ctxReportDef tans2 = BuildReportDef(MyDataSet.Tables["ctResults"].Rows[i]);
                        // Rows that BuildReportDef rejects, because ReportId is NULL or the
                        // mapping failed, are left out rather than stopping the load.
                        if (tans2 != null) { reps.AllReportDefs.Add(tans2); }

                    }
                }
                return reps;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Creates an empty definitions table under the given name with the columns that
        /// BuildReportDef reads and SaveReportDefinition writes, and returns whether the table
        /// exists afterwards. CREATE TABLE reports no row count, so success is judged by asking
        /// DoesTableExist. A table that already existed under that name therefore also yields true,
        /// with the create error recorded in MyErrors.
        /// </summary>
        public async Task<bool> CreateReportingTable(string tbName)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                // The name is wrapped in brackets with each ] doubled, so a name such as a]b
                // becomes [a]]b] and SQL Server reads it as one identifier.
                sb.Append("CREATE TABLE [" + tbName?.Replace("]", "]]") + "](");
                // The database generates ReportId from 1 upward. This matches
                // SaveReportDefinition, which treats a ReportId of 0 as a new record and leaves
                // the column out of its INSERT.
                sb.AppendLine("[ReportId] [bigint] IDENTITY(1,1) NOT NULL PRIMARY KEY,");
                sb.AppendLine("[ReportType] [int] NOT NULL,");
                sb.AppendLine("[MenuName] [varchar](150) NOT NULL,");
                sb.AppendLine("[ReportName] [varchar](150) NOT NULL,");
                sb.AppendLine("[ParentReportName] [varchar](150) NULL,");
                sb.AppendLine("[RecordReportName] [varchar](150) NULL,");
                sb.AppendLine("[WorkspaceName] [varchar](150) NULL,");
                sb.AppendLine("[ReportFileName] [varchar](150) NULL,");
                sb.AppendLine("[IsSubReport] [bit] NULL,");
                sb.AppendLine("[WorkingTableName] [varchar](500) NULL,");
                sb.AppendLine("[ProcName] [varchar](500) NOT NULL,");
                sb.AppendLine("[SuccessProcName] [varchar](500) NULL,");
                sb.AppendLine("[ReportParams] [varchar](1500) NULL,");
                sb.AppendLine("[SuccessParams] [varchar](1500) NULL,");
                sb.AppendLine("[CtId] [varchar](50) NULL,");
                sb.AppendLine("[ctStatus] [int] NULL,");
                sb.AppendLine("[DateCreated] [datetime] NULL,");
                sb.AppendLine("[LastEdit] [datetime] NULL,");
                sb.AppendLine("[ctStaff] [varchar](50) NULL,");
                sb.AppendLine("[ReportNotes] [text] NULL)");

                SqlCommand cmd = CreateCommand(sb.ToString());
                await ExecuteCommandAsync(cmd);
                return await DoesTableExist(tbName);
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Creates the report procedure for a definition, or its success procedure when
        /// IsSuccessProc is true, by declaring its parameters and appending sql as the body. It
        /// then returns whether a procedure of the final name exists. The definition object may be
        /// changed: when the name is taken and ReplaceExisting is false, a timestamped name is
        /// written back into d, so d must be saved after this call to point at the new procedure.
        /// </summary>
        public async Task<bool> CreateProcFromDefAndQuery(ctxReportDef d, string sql, bool IsSuccessProc, bool ReplaceExisting = false)
        {
            try
            {
                string procName = d.ProcName;
                if (IsSuccessProc) { procName = d.SuccessProcName; }
                // With ReplaceExisting the old procedure is dropped first. Otherwise the original
                // name gets an 18-digit suffix of day, month, year, hour, minute, second and four
                // fractional-second digits.
                if (await DoesProcExist(procName))
                {
                    if (ReplaceExisting)
                    {
                        await DeleteProc(procName);
                    }
                    else
                    {
                        procName += DateTime.Now.ToString("ddMMyyyyHHmmssffff");
                        if (IsSuccessProc) { d.SuccessProcName = procName; }
                        else
                        {
                            d.ProcName = procName;
                        }
                    }
                }
                StringBuilder sb = new StringBuilder();
                // The procedure name is inserted as written, without brackets, so it must already
                // be a valid SQL identifier.
                sb.AppendLine("CREATE PROCEDURE " + procName);

                List<ctxParam> prms;
                if (IsSuccessProc)
                {
                    prms = d.ExtractSucessParams();
                }
                else
                {
                    prms = d.ExtractReportParams(false);
                }
                if (prms.Count > 0)
                {
                    for (int i = 0; i < prms.Count; i++)
                    {
                        // A parameter gets a trailing comma only when some later parameter is not
                        // PP, so the last declared one never ends in a comma even if PP entries
                        // follow it. Example: for SD, FD, PP the lines are @SD with a comma, @FD
                        // without one, and nothing for PP. For SD, PP, FD they are @SD with a
                        // comma, nothing for PP, then @FD without a comma.
                        if (prms.Skip(i + 1).Any(p => p.ParamName != "PP"))
                        {
                            //dont add PP params
                            if (prms[i].ParamName != "PP")
                            {
                                sb.AppendLine("@" + prms[i].ParamName + " " + prms[i].ParamType + " ,");
                            }

                        }
                        else
                        {
                            //don't add PP params
                            if (prms[i].ParamName != "PP")
                            {
                                sb.AppendLine("@" + prms[i].ParamName + " " + prms[i].ParamType + " ");
                            }
                        }
                    }
                }

                // AS on its own line separates the header from the body. GetProcSQL with
                // ExtractSelect looks for AS to recover that body.
                sb.AppendLine("AS");
                sb.AppendLine("");

                sb.Append(sql);
                SqlCommand cmd = CreateCommand(sb.ToString());
                await ExecuteCommandAsync(cmd);
                // CREATE PROCEDURE reports no row count, so success is checked by looking the
                // procedure up; any SQL error from the body is in MyErrors.
                return await DoesProcExist(procName);
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Produces the same CREATE PROCEDURE text as CreateProcFromDefAndQuery but does not run
        /// it, check for an existing procedure or rename, so the two methods must be changed
        /// together to stay identical. Returns an empty string if building fails, for example when
        /// d is null.
        /// </summary>
        public string GetCreateProcSQLFromDefAndQuery(ctxReportDef d, string sql, bool IsSuccessProc)
        {
            try
            {
                string procName = d.ProcName;
                if (IsSuccessProc) { procName = d.SuccessProcName; }
                StringBuilder sb = new StringBuilder();
                sb.AppendLine("CREATE PROCEDURE " + procName);

                List<ctxParam> prms;
                if (IsSuccessProc)
                {
                    prms = d.ExtractSucessParams();
                }
                else
                {
                    prms = d.ExtractReportParams(false);
                }
                if (prms.Count > 0)
                {
                    for (int i = 0; i < prms.Count; i++)
                    {
                        if (prms.Skip(i + 1).Any(p => p.ParamName != "PP"))
                        {
                            //dont add PP params
                            if (prms[i].ParamName != "PP")
                            {
                                sb.AppendLine("@" + prms[i].ParamName + " " + prms[i].ParamType + " ,");
                            }

                        }
                        else
                        {
                            //don't add PP params
                            if (prms[i].ParamName != "PP")
                            {
                                sb.AppendLine("@" + prms[i].ParamName + " " + prms[i].ParamType + " ");
                            }
                        }
                    }
                }

                sb.AppendLine("AS");
                sb.AppendLine("");

                sb.Append(sql);

                return sb.ToString();
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return "";
            }
        }

        /// <summary>
        /// Writes a definition to ctxReports, as an UPDATE of the row with X.ReportId when that id
        /// is positive and as an INSERT otherwise. Returns true only when exactly one row was
        /// affected.
        /// </summary>
        public async Task<bool> SaveReportDefinition(ctxReportDef X)
        {
            try
            {
                bool ans = false;
                string sql = "";

                SqlCommand cmd;
                string tbName = X.WorkingTableName;
                // A data source name is stored after the table name with a | separator: for table
                // PassMailingList and source DS the column holds PassMailingList|DS.
                if (string.IsNullOrEmpty(X.WorkingDataSourceName) == false)
                { tbName = X.WorkingTableName + "|" + X.WorkingDataSourceName; }


                    if (X.ReportId > 0)
                {
                    sql = "UPDATE ctxReports SET ";
                    sql += " ReportType = @pReportType, ";
                    sql += " MenuName = @pMenuName, ";
                    sql += " ReportName = @pReportName, ";
                    sql += " ParentReportName = @pParentReportName, ";
                    sql += " RecordReportName = @pRecordReportName, ";
                    sql += " WorkspaceName = @pWorkspaceName, ";
                    sql += " ReportFileName = @pReportFileName, ";
                    sql += " IsSubReport = @pIsSubReport, ";
                    sql += " WorkingTableName = @pWorkingTableName, ";
                    sql += " ProcName = @pProcName, ";
                    sql += " SuccessProcName = @pSuccessProcName, ";
                    sql += " ReportParams = @pReportParams, ";
                    sql += " SuccessParams = @pSuccessParams, ";
                    sql += " CtId = @pCtId, ";
                    sql += " ctStatus = @pctStatus, ";
                    sql += " DateCreated = @pDateCreated, ";
                    sql += " LastEdit = @pLastEdit, ";
                    sql += " ctStaff = @pctStaff, ";
                    sql += " ReportNotes = @pReportNotes ";

                    sql += "   WHERE (ReportId =@pReportId)";

                    cmd = CreateCommand(sql);
                    cmd.Parameters.Add(new SqlParameter("@pReportType", (int)X.ReportType));
                    // A string property left null gives its SqlParameter no value, and SQL Server
                    // rejects a statement whose parameter was not supplied, so every string here
                    // needs at least an empty string. BuildReportDef and the default builders
                    // below provide that.
                    cmd.Parameters.Add(new SqlParameter("@pMenuName", X.MenuName));
                    cmd.Parameters.Add(new SqlParameter("@pReportName", X.ReportName));
                    cmd.Parameters.Add(new SqlParameter("@pParentReportName", X.ParentReportName));
                    cmd.Parameters.Add(new SqlParameter("@pRecordReportName", X.RecordReportName));
                    cmd.Parameters.Add(new SqlParameter("@pWorkspaceName", X.WorkspaceName));
                    cmd.Parameters.Add(new SqlParameter("@pReportFileName", X.ReportFileName));
                    cmd.Parameters.Add(new SqlParameter("@pIsSubReport", X.IsSubReport));
                    cmd.Parameters.Add(new SqlParameter("@pWorkingTableName", tbName));
                    cmd.Parameters.Add(new SqlParameter("@pProcName", X.ProcName));
                    cmd.Parameters.Add(new SqlParameter("@pSuccessProcName", X.SuccessProcName));
                    cmd.Parameters.Add(new SqlParameter("@pReportParams", X.ReportParams));
                    cmd.Parameters.Add(new SqlParameter("@pSuccessParams", X.SuccessParams));
                    cmd.Parameters.Add(new SqlParameter("@pCtId", X.CtId));
                    cmd.Parameters.Add(new SqlParameter("@pctStatus", X.ctStatus));
                    cmd.Parameters.Add(new SqlParameter("@pDateCreated", X.DateCreated));
                    cmd.Parameters.Add(new SqlParameter("@pLastEdit", X.LastEdit));
                    cmd.Parameters.Add(new SqlParameter("@pctStaff", X.ctStaff));
                    cmd.Parameters.Add(new SqlParameter("@pReportNotes", X.ReportNotes));
                    // On update every column, including CtId and DateCreated, is overwritten with
                    // the object's values.
                    cmd.Parameters.Add(new SqlParameter("@pReportId", X.ReportId));

                }
                else
                {
                    sql = "INSERT INTO ctxReports(ReportType, MenuName, ReportName, ParentReportName, RecordReportName, WorkspaceName, ReportFileName, IsSubReport, WorkingTableName, ProcName, SuccessProcName, ReportParams, SuccessParams, CtId, ctStatus, DateCreated, LastEdit, ctStaff, ReportNotes)";
                    sql += " VALUES ( @pReportType,";
                    sql += "@pMenuName,";
                    sql += "@pReportName,";
                    sql += "@pParentReportName,";
                    sql += "@pRecordReportName,";
                    sql += "@pWorkspaceName,";
                    sql += "@pReportFileName,";
                    sql += "@pIsSubReport,";
                    sql += "@pWorkingTableName,";
                    sql += "@pProcName,";
                    sql += "@pSuccessProcName,";
                    sql += "@pReportParams,";
                    sql += "@pSuccessParams,";
                    sql += "@pCtId,";
                    sql += "@pctStatus,";
                    sql += "@pDateCreated,";
                    sql += "@pLastEdit,";
                    sql += "@pctStaff,";
                    sql += "@pReportNotes)";

                    cmd = CreateCommand(sql);
                    cmd.Parameters.Add(new SqlParameter("@pReportType", (int)X.ReportType));
                    cmd.Parameters.Add(new SqlParameter("@pMenuName", X.MenuName));
                    cmd.Parameters.Add(new SqlParameter("@pReportName", X.ReportName));
                    cmd.Parameters.Add(new SqlParameter("@pParentReportName", X.ParentReportName));
                    cmd.Parameters.Add(new SqlParameter("@pRecordReportName", X.RecordReportName));
                    cmd.Parameters.Add(new SqlParameter("@pWorkspaceName", X.WorkspaceName));
                    cmd.Parameters.Add(new SqlParameter("@pReportFileName", X.ReportFileName));
                    cmd.Parameters.Add(new SqlParameter("@pIsSubReport", X.IsSubReport));
                    cmd.Parameters.Add(new SqlParameter("@pWorkingTableName", tbName));
                    cmd.Parameters.Add(new SqlParameter("@pProcName", X.ProcName));
                    cmd.Parameters.Add(new SqlParameter("@pSuccessProcName", X.SuccessProcName));
                    cmd.Parameters.Add(new SqlParameter("@pReportParams", X.ReportParams));
                    cmd.Parameters.Add(new SqlParameter("@pSuccessParams", X.SuccessParams));
                    // A new record without a CtId gets a fresh GUID string. The ReportId the
                    // database assigns is not read back, so X.ReportId stays 0 and saving the same
                    // object again inserts another row.
                    string tCt = Guid.NewGuid().ToString();
                    if (string.IsNullOrEmpty(X.CtId) == false)
                    {
                        tCt = X.CtId;
                    }
                    cmd.Parameters.Add(new SqlParameter("@pCtId", tCt));
                    cmd.Parameters.Add(new SqlParameter("@pctStatus", X.ctStatus));
                    cmd.Parameters.Add(new SqlParameter("@pDateCreated", X.DateCreated));
                    cmd.Parameters.Add(new SqlParameter("@pLastEdit", X.LastEdit));
                    cmd.Parameters.Add(new SqlParameter("@pctStaff", X.ctStaff));
                    cmd.Parameters.Add(new SqlParameter("@pReportNotes", X.ReportNotes));


                }


                // ExecuteCommandAsync returns the rows affected, -1 or -2. Only 1 counts as
                // success, so an UPDATE whose ReportId matches no row returns false.
                if (await ExecuteCommandAsync(cmd) == 1)
                {
                    ans = true;
                }

                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return false;
            }
        }


        /// <summary>
        /// Deletes the definition row with the given id and returns true when exactly one row was
        /// removed; an unknown id returns false. Only the definition row is removed; its stored
        /// procedures are left in place.
        /// </summary>
        public async Task<bool> DeleteReportDefinition(long RepId)
        {
            try
            {
                bool ans = false;
                // The id is a long, so formatting it into the text yields only digits and an
                // optional minus sign.
                string sql = String.Format("DELETE from ctxReports where ReportId = {0}", RepId);
                SqlCommand cmd = new SqlCommand(sql, ctConn);
                if (await ExecuteCommandAsync(cmd) == 1)
                { ans = true; }
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Creates four general mailing-list reports, for passengers, drivers, organisations and
        /// passenger assistants, each as a procedure plus a definition with empty record and
        /// workspace names. The result counts the pairs where both steps succeeded, from 0 to 4.
        /// Each run replaces the procedures but inserts new definition rows, because the
        /// definitions have ReportId 0.
        /// </summary>
        public async Task<int> CreateDefaultMailingLists()
        {
            try
            {
                int ans = 0;
                string sql = "";
                sql = "SELECT    ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ";
                sql += " ctxPlaces_1.PostalAddress, ";
                // PostalAddressLine converts the address to at most 400 characters and replaces
                // carriage returns and line feeds with spaces, giving a single-line version beside
                // the multi-line PostalAddress.
                sql += " REPLACE(REPLACE(CONVERT (VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLine,";
                sql += " ctxPlaces_1.Postcode";
                // Left outer joins keep every passenger even without a place or person row; those
                // columns are then NULL.
                sql += " FROM    ctxPassengers LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxPassengers.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxPassengers.PersonId = ctxPeople.PersonId";
                // Only passengers with ctStatus below 50 are listed, the same status test
                // LoadAllReports applies to definitions.
                sql += " WHERE    (ctxPassengers.ctStatus < 50)";
                sql += " ORDER BY ctxPeople.Surname, ctxPlaces_1.Postcode";


                ctxReportDef d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsPassengerMailingList";
                d.ReportNotes = "Mail List of All Passengers that havn't been cancelled";
                d.ReportParams = "";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                // This table name carries a | part, the same form SaveReportDefinition builds from
                // WorkingDataSourceName.
                d.WorkingTableName = "PassMailingList|DataSetName";
                d.ReportName = "All Passenger Mailing List";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                // ReplaceExisting true drops any procedure of the same name, so the procedure name
                // stays fixed. The definition is saved only when the procedure exists afterwards.
                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }


                sql = "SELECT    ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ";
                sql += " ctxPlaces_1.PostalAddress, ";
                sql += " REPLACE(REPLACE(CONVERT (VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLine,";
                sql += " ctxPlaces_1.Postcode";
                sql += " FROM    ctxDrivers LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxDrivers.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxDrivers.PersonId = ctxPeople.PersonId";
                sql += " WHERE    (ctxDrivers.ctStatus < 50)";
                sql += " ORDER BY ctxPeople.Surname";

                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsDriverMailingList";
                d.ReportNotes = "Mail List of All Drivers that havn't been cancelled";
                d.ReportParams = "";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "DriverMailingList";
                d.ReportName = "All Driver Mailing List";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }

                sql = "SELECT    ctxOrganisations.OrgName, ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ";
                sql += " ctxPlaces_1.PostalAddress, ";
                sql += " REPLACE(REPLACE(CONVERT (VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLine,";
                sql += " ctxPlaces_1.Postcode";
                sql += " FROM    ctxOrganisations LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxOrganisations.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxOrganisations.PersonId = ctxPeople.PersonId";
                sql += " WHERE    (ctxOrganisations.ctStatus < 50)";
                sql += " ORDER BY ctxOrganisations.OrgName";
                sql += " ";


                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsOrgMailingList";
                d.ReportNotes = "Mail List of All Organisations that havn't been cancelled";
                d.ReportParams = "";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "OrgMailingList";
                d.ReportName = "All Organisation Mailing List";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }

                sql = "SELECT    ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ctxPlaces_1.PostalAddress, REPLACE(REPLACE(CONVERT(VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLIne, ";
                sql += "   ctxPlaces_1.Postcode";
                sql += " FROM    ctxPassAssists LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxPassAssists.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxPassAssists.PersonId = ctxPeople.PersonId";
                sql += " WHERE    (ctxPassAssists.ctStatus < 50)";
                sql += " ORDER BY ctxPeople.Surname";

                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsPAMailingList";
                d.ReportNotes = "Mail List of All Passenger Assistants that havn't been cancelled";
                d.ReportParams = "";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "PAMailingList";
                d.ReportName = "All PA's Mailing List";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }






                // Each report adds one only if its procedure was created and its definition saved,
                // so a partial failure gives a count below four, with the reasons in MyErrors.
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return 0;
            }

        }

        public async Task<int> CreateDefaultMailingListsRecordReports()
        {
            try
            {
                int ans = 0;
                string sql = "";
                sql = "SELECT    ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ";
                sql += " ctxPlaces_1.PostalAddress, ";
                sql += " REPLACE(REPLACE(CONVERT (VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLine,";
                sql += " ctxPlaces_1.Postcode";
                sql += " FROM    ctxPassengers LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxPassengers.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxPassengers.PersonId = ctxPeople.PersonId";
                // @ID is the procedure parameter declared from the ID entry in ReportParams below;
                // here it is compared with the passenger's PersonId.
                sql += " WHERE  (ctxPassengers.PersonId = @ID)";
                sql += " ORDER BY ctxPeople.Surname, ctxPlaces_1.Postcode";


                ctxReportDef d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                // The RecReports suffix keeps these procedures apart from the general ones of
                // CreateDefaultMailingLists, which ReplaceExisting would otherwise drop and
                // overwrite with this filtered version.
                d.ProcName = "ctx_QuickReportsPassengerMailingListRecReports";
                d.ReportNotes = "Mail List of All Passengers that havn't been cancelled";
                // A single entry with just the code. The ID code is described as carrying the
                // record's id when the report runs as a record report.
                d.ReportParams = "ID";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "PassMailingList";
                d.ReportName = "All Passenger Mailing List";
                d.RecordReportName = "Passenger";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }


                sql = "SELECT    ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ";
                sql += " ctxPlaces_1.PostalAddress, ";
                sql += " REPLACE(REPLACE(CONVERT (VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLine,";
                sql += " ctxPlaces_1.Postcode";
                sql += " FROM    ctxDrivers LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxDrivers.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxDrivers.PersonId = ctxPeople.PersonId";
                sql += " WHERE    (ctxDrivers.PersonId = @ID)";
                sql += " ORDER BY ctxPeople.Surname";

                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsDriverMailingListRecReports";
                d.ReportNotes = "Mail List of All Drivers that havn't been cancelled";
                d.ReportParams = "ID";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "DriverMailingList";
                d.ReportName = "All Driver Mailing List";
                d.RecordReportName = "Driver";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }

                sql = "SELECT    ctxOrganisations.OrgName, ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ";
                sql += " ctxPlaces_1.PostalAddress, ";
                sql += " REPLACE(REPLACE(CONVERT (VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLine,";
                sql += " ctxPlaces_1.Postcode";
                sql += " FROM    ctxOrganisations LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxOrganisations.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxOrganisations.PersonId = ctxPeople.PersonId";
                // Organisations are matched on OrgId, while the other three lists match @ID
                // against PersonId.
                sql += " WHERE    (ctxOrganisations.OrgId = @ID)";
                sql += " ORDER BY ctxOrganisations.OrgName";
                sql += " ";


                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsOrgMailingListRecReports";
                d.ReportNotes = "Mail List of All Organisations that havn't been cancelled";
                d.ReportParams = "ID";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "OrgMailingList";
                d.ReportName = "All Organisation Mailing List";
                d.RecordReportName = "Organisation";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }

                sql = "SELECT    ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ctxPlaces_1.PostalAddress, REPLACE(REPLACE(CONVERT(VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLIne, ";
                sql += "   ctxPlaces_1.Postcode";
                sql += " FROM    ctxPassAssists LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxPassAssists.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxPassAssists.PersonId = ctxPeople.PersonId";
                sql += " WHERE    (ctxPassAssists.PersonId = @ID)";
                sql += " ORDER BY ctxPeople.Surname";

                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsPAMailingListRecReports";
                d.ReportNotes = "Mail List of All Passenger Assistants that havn't been cancelled";
                d.ReportParams = "ID";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "PAMailingList";
                d.ReportName = "All PA's Mailing List";
                d.RecordReportName = "PassAssist";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }




                // The count runs from 0 to 4 as in CreateDefaultMailingLists.
                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return 0;
            }

        }
        /// <summary>
        /// Creates the four general mailing lists again, this time with WorkspaceName set, so they
        /// appear under the Passengers, Drivers, Organisations and PassAssists workspaces in
        /// GeneralReportsMenus. They reuse the procedure names and queries of
        /// CreateDefaultMailingLists, so running both replaces those procedures with identical
        /// bodies and leaves two definitions pointing at each.
        /// </summary>
        public async Task<int> CreateDefaultMailingListsForWorkspaces()
        {
            try
            {
                int ans = 0;
                string sql = "";
                sql = "SELECT    ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ";
                sql += " ctxPlaces_1.PostalAddress, ";
                sql += " REPLACE(REPLACE(CONVERT (VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLine,";
                sql += " ctxPlaces_1.Postcode";
                sql += " FROM    ctxPassengers LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxPassengers.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxPassengers.PersonId = ctxPeople.PersonId";
                sql += " WHERE    (ctxPassengers.ctStatus < 50)";
                sql += " ORDER BY ctxPeople.Surname, ctxPlaces_1.Postcode";


                ctxReportDef d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsPassengerMailingList";
                d.ReportNotes = "Mail List of All Passengers that havn't been cancelled";
                d.ReportParams = "";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "PassMailingList";
                d.ReportName = "All Passenger Mailing List";
                d.RecordReportName = "";
                d.ReportFileName = "";
                // This WorkspaceName becomes the first grouping key of GeneralReportsMenus.
                d.WorkspaceName = "Passengers";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }


                sql = "SELECT    ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ";
                sql += " ctxPlaces_1.PostalAddress, ";
                sql += " REPLACE(REPLACE(CONVERT (VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLine,";
                sql += " ctxPlaces_1.Postcode";
                sql += " FROM    ctxDrivers LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxDrivers.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxDrivers.PersonId = ctxPeople.PersonId";
                sql += " WHERE    (ctxDrivers.ctStatus < 50)";
                sql += " ORDER BY ctxPeople.Surname";

                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsDriverMailingList";
                d.ReportNotes = "Mail List of All Drivers that havn't been cancelled";
                d.ReportParams = "";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "DriverMailingList";
                d.ReportName = "All Driver Mailing List";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "Drivers";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }

                sql = "SELECT    ctxOrganisations.OrgName, ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ";
                sql += " ctxPlaces_1.PostalAddress, ";
                sql += " REPLACE(REPLACE(CONVERT (VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLine,";
                sql += " ctxPlaces_1.Postcode";
                sql += " FROM    ctxOrganisations LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxOrganisations.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxOrganisations.PersonId = ctxPeople.PersonId";
                sql += " WHERE    (ctxOrganisations.ctStatus < 50)";
                sql += " ORDER BY ctxOrganisations.OrgName";
                sql += " ";


                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsOrgMailingList";
                d.ReportNotes = "Mail List of All Organisations that havn't been cancelled";
                d.ReportParams = "";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "OrgMailingList";
                d.ReportName = "All Organisation Mailing List";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "Organisations";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }

                sql = "SELECT    ctxPeople.Title, ctxPeople.Forename, ctxPeople.Surname, ctxPlaces_1.PostalAddress, REPLACE(REPLACE(CONVERT(VARCHAR(400), ctxPlaces_1.PostalAddress), CHAR(13), ' '), CHAR(10), ' ') AS PostalAddressLIne, ";
                sql += "   ctxPlaces_1.Postcode";
                sql += " FROM    ctxPassAssists LEFT OUTER JOIN";
                sql += "   ctxPlaces AS ctxPlaces_1 ON ctxPassAssists.PlaceId = ctxPlaces_1.PlaceId LEFT OUTER JOIN";
                sql += "   ctxPeople ON ctxPassAssists.PersonId = ctxPeople.PersonId";
                sql += " WHERE    (ctxPassAssists.ctStatus < 50)";
                sql += " ORDER BY ctxPeople.Surname";

                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Mailing Lists";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsPAMailingList";
                d.ReportNotes = "Mail List of All Passenger Assistants that havn't been cancelled";
                d.ReportParams = "";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "PAMailingList";
                d.ReportName = "All PA's Mailing List";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "PassAssists";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }

                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return 0;
            }

        }

        public async Task<int> CreateDefaultVehicleExpiryList()
        {
            try
            {
                int ans = 0;
                string sql = "";
                sql = "SELECT    VehNo, RegNo, DiaryDescription, RoadTax, MOT, Insurance";
                sql += " FROM    ctxVehicles";
                // Both bounds are inclusive, so a date equal to @SD or @FD is listed.
                sql += " WHERE    (ctStatus < 50) AND (MOT >= @SD) ";
                sql += " AND (MOT <= @FD)";
                // UNION removes duplicate rows, and the three selects return identical rows for
                // the same vehicle, so a vehicle with two or three of its dates in range still
                // appears once.
                sql += " UNION";
                sql += " SELECT    VehNo, RegNo, DiaryDescription, RoadTax, MOT, Insurance";
                sql += " FROM    ctxVehicles";
                sql += " WHERE    (ctStatus < 50) AND (RoadTax >= @SD) ";
                sql += " AND (RoadTax <= @FD)";
                sql += " UNION";
                sql += " SELECT    VehNo, RegNo, DiaryDescription, RoadTax, MOT, Insurance";
                sql += " FROM    ctxVehicles";
                sql += " WHERE    (ctStatus < 50) AND (Insurance >= @SD) ";
                sql += " AND (Insurance <= @FD)";
                // The final ORDER BY sorts the combined result, not only the last select.
                sql += " ORDER BY DiaryDescription";

                ctxReportDef d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Vehicle Expiries";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.ReportFromGenealWorkspace;
                d.ParentReportName = "";
                d.ProcName = "ctx_QuickReportsAllVehicleExpiries";
                d.ReportNotes = "List of vehicles with standard expiries in date range that havn't been cancelled";
                // Two pipe-separated entries, SD and FD, become the @SD and @FD parameters the
                // query uses.
                d.ReportParams = "SD,0,Start Date|FD,0,Finish Date";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "VehicleList";
                d.ReportName = "Standard Vehicle Expiries";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }


                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return 0;
            }

        }

        public async Task<int> CreateTestTodayItems()
        {
            try
            { 
                int ans = 0;
                string sql = "";
                // Each block yields one row: a fixed Event label and the count of active drivers
                // whose date is no later than 30 days after @SD and who have no matching reminder
                // event recent enough.
                sql = "SELECT    'Licence Check Due' AS Event, COUNT(ctxDrivers.PersonId) AS NrDrivers";
                sql += " FROM    ctxDrivers LEFT OUTER JOIN";
                sql += "       (SELECT    OwnerId AS PersonId";
                sql += "     FROM    DriverEvents";
                // A reminder counts when DATEDIFF(DAY, EventDate, @SD) is below 180, that is when
                // it is dated fewer than 180 days before @SD or on or after it. Example: with @SD
                // on day 200, a reminder on day 30 gives 170 and still excludes the driver, while
                // one on day 10 gives 190 and does not.
                sql += "     WHERE    (ctStatus < 50) AND (EventType = 'Licence Check Reminder Sent') AND (DATEDIFF(DAY, EventDate, @SD) < 180)) AS Reminder ON ";
                sql += "   ctxDrivers.PersonId = Reminder.PersonId";
                // The left join combined with Reminder.PersonId IS NULL keeps only drivers without
                // such a reminder. Dates already past also satisfy <= DATEADD(DAY, 30, @SD), so
                // overdue drivers are counted too, while a NULL date fails the comparison and is
                // not counted.
                sql += " WHERE    (ctxDrivers.ctStatus < 50) AND (ctxDrivers.LicenceChecked <= DATEADD(DAY, 30, @SD)) AND (Reminder.PersonId IS NULL)";
                // Each block is an aggregate without GROUP BY and so gives exactly one row, and
                // the four labels differ, so UNION merges nothing. The result always has four
                // rows, some possibly with a count of zero.
                sql += " UNION";
                sql += " SELECT    'Training Due To Expire' AS Event, COUNT(ctxDrivers.PersonId) AS NrDrivers";
                sql += " FROM    ctxDrivers LEFT OUTER JOIN";
                sql += "       (SELECT    OwnerId AS PersonId";
                sql += "     FROM    DriverEvents";
                sql += "     WHERE    (ctStatus < 50) AND (EventType = 'Training Expiry Reminder Sent') AND (DATEDIFF(DAY, EventDate,  @SD) < 180)) AS Reminder ON ";
                sql += "   ctxDrivers.PersonId = Reminder.PersonId";
                sql += " WHERE    (ctxDrivers.ctStatus < 50) AND (ctxDrivers.TrainingExpires<= DATEADD(DAY, 30,  @SD)) AND (Reminder.PersonId IS NULL)";
                sql += " UNION";
                sql += " SELECT    'Disclosure Due To Expire' AS Event, COUNT(ctxDrivers.PersonId) AS NrDrivers";
                sql += " FROM    ctxDrivers LEFT OUTER JOIN";
                sql += "       (SELECT    OwnerId AS PersonId";
                sql += "     FROM    DriverEvents";
                sql += "     WHERE    (ctStatus < 50) AND (EventType = 'Disclosure Renewal Reminder Sent') AND (DATEDIFF(DAY, EventDate,  @SD) < 180)) AS Reminder ON ";
                sql += "   ctxDrivers.PersonId = Reminder.PersonId";
                sql += " WHERE    (ctxDrivers.ctStatus < 50) AND (ctxDrivers.PNCExpires <= DATEADD(DAY, 30,  @SD)) AND (Reminder.PersonId IS NULL)";
                sql += " UNION";
                sql += " SELECT    'Licence Due To Expire' AS Event, COUNT(ctxDrivers.PersonId) AS NrDrivers";
                sql += " FROM    ctxDrivers LEFT OUTER JOIN";
                sql += "       (SELECT    OwnerId AS PersonId";
                sql += "     FROM    DriverEvents";
                sql += "     WHERE    (ctStatus < 50) AND (EventType = 'Licence Expiry Letter Sent') AND (DATEDIFF(DAY, EventDate, @SD) < 180)) AS Reminder ON ";
                sql += "   ctxDrivers.PersonId = Reminder.PersonId";
                sql += " WHERE    (ctxDrivers.ctStatus < 50) AND (ctxDrivers.LicenceExpires <= DATEADD(DAY, 30,  @SD)) AND (Reminder.PersonId IS NULL)";


                ctxReportDef d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Driver Expires";
                d.IsSubReport = false;
                // TodaysItemsReport puts this definition into TodayItemsMenus, grouped by
                // MenuName.
                d.ReportType = ctxReportingOptions.ctxReportTypes.TodaysItemsReport;
                d.ParentReportName = "";
                d.ProcName = "ctx_TodayReportsDriverExpiries";
                d.ReportNotes = "Driver Expires in date range";
                d.ReportParams = "SD,0,Start Date";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "DriverList";
                d.ReportName = "ctxSummaryGrid";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "";

                if (await CreateProcFromDefAndQuery(d, sql, false, true))
                {
                    if (await this.SaveReportDefinition(d))
                    {
                        ans += 1;
                    }
                }

                // The second definition creates no procedure and relies on the one just created
                // under the same ProcName. It differs in MenuName, ReportName and WorkspaceName.
                d = new ctxReportDef();

                d.ctStaff = "Velberex";
                d.ctStatus = 0;
                d.DateCreated = DateTime.Now;
                d.LastEdit = DateTime.Now;
                d.MenuName = "Driver Expires Shauns";
                d.IsSubReport = false;
                d.ReportType = ctxReportingOptions.ctxReportTypes.TodaysItemsReport;
                d.ParentReportName = "";
                d.ProcName = "ctx_TodayReportsDriverExpiries";
                d.ReportNotes = "Driver Expires in date range";
                d.ReportParams = "SD,0,Start Date";
                d.SuccessParams = "";
                d.SuccessProcName = "";
                d.WorkingTableName = "DriverList";
                d.ReportName = "ctxSummaryGrid2";
                d.RecordReportName = "";
                d.ReportFileName = "";
                d.WorkspaceName = "Velberex";

                // It is saved whether or not the procedure creation above succeeded.
                if (await this.SaveReportDefinition(d))
                {
                    ans += 1;
                }

                return ans;
            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return 0;
            }

        }

        /// <summary>
        /// Stores the connection string and creates the SqlConnection without opening it; each
        /// helper opens and closes it as needed.
        /// </summary>
        public ctxReporting(string constr)
        {
            this.ctConStr = constr;
            SetConnection(ctConStr);
        }

        /// <summary>
        /// This single connection carries every query and command in the class. Helpers close it
        /// after each operation, so it is normally closed between calls.
        /// </summary>
        public SqlConnection ctConn { get; set; }
        /// <summary>
        /// Holds results of read queries as one DataTable per table name. DoParamSearchAsync
        /// creates the DataSet on demand and replaces a table of the same name on each fill.
        /// </summary>
        public DataSet MyDataSet { get; set; }
        /// <summary>
        /// Defaults to an empty string until the constructor or SetConnection assigns it.
        /// </summary>
        public string ctConStr { get; set; } = "";

        /// <summary>
        /// Replaces ctConn with a new, unopened SqlConnection. A null or empty conStr keeps the
        /// current ctConStr, so passing an empty string rebuilds the connection with the stored
        /// string.
        /// </summary>
        public void SetConnection(string conStr)
        {
            try
            {
                if (string.IsNullOrEmpty(conStr) == false)
                {
                    ctConStr = conStr;
                }
                ctConn = new SqlConnection { ConnectionString = ctConStr };
            }
            catch (Exception ex)
            {
                AddError(ex.Message);
                // Unlike most methods here it rethrows after recording, so an invalid connection
                // string makes the constructor fail.
                throw;
            }
        }

        /// <summary>
        /// This function takes an sql string that returns ONE string value, i.e max(something),min(something),count(*),avg(something) etc
        /// </summary>
        /// <param name="sql">the String line to execute</param>
        /// <returns>a singke string value usually a number as string</returns>
        public string GetOneValue(string sql)
        {
            try
            {
                SqlCommand cmd = new SqlCommand(sql, ctConn);
                // Opens only when not already open, but the connection is closed afterwards either
                // way.
                if (ctConn.State != System.Data.ConnectionState.Open)
                {
                    ctConn.Open();
                }
                // ExecuteScalar returns the first column of the first row; extra rows and columns
                // are ignored.
                object ans = cmd.ExecuteScalar(); ;
                ctConn.Close();

                // null means no rows. A NULL value arrives as DBNull, whose ToString gives an
                // empty string, so both cases return "" and cannot be told apart from an empty
                // text value.
                if (ans == null)
                {
                    return "";
                }
                return ans.ToString();


            }
            catch (Exception ex)
            {
                // On failure the connection is closed before the error is recorded and an empty
                // string is returned.
                if (ctConn.State != System.Data.ConnectionState.Closed)
                {
                    ctConn.Close();
                }
                AddError(ex.Message);
                return "";
            }
        }

        /// <summary>
        /// This function takes an sql command that returns ONE string value, i.e max(something),min(something),count(*),avg(something) etc
        /// </summary>
        /// <param name="cmd">the SqlCommand to execute</param>
        /// <returns>a singke string value usually a number as string</returns>
        public async Task<string> GetOneValueAsync(SqlCommand cmd)
        {
            try
            {


                // The command must already be bound to ctConn, as every caller here does. The
                // connection is opened synchronously even in this async method.
                if (ctConn.State != System.Data.ConnectionState.Open)
                {
                    ctConn.Open();
                }
                object ans = await cmd.ExecuteScalarAsync();
                ctConn.Close();

                if (ans == null)
                {
                    return "";
                }
                return ans.ToString();


            }
            catch (Exception ex)
            {
                if (ctConn.State != System.Data.ConnectionState.Closed)
                {
                    ctConn.Close();
                }
                AddError(ex.Message);
                return "";
            }
        }
        /// <summary>
        /// Holds every error message caught in this class in the order recorded. It is created on
        /// the first error and never cleared here, so callers that want the errors of one operation
        /// compare counts before and after, as RunCtxSuccessProc does.
        /// </summary>
        public List<string> MyErrors { get; set; }

        /// <summary>
        /// Zero while MyErrors is still null, so the count can be read before any error has
        /// occurred.
        /// </summary>
        public int ctErrorCount
        {
            get
            {
                if (MyErrors == null)
                {
                    return 0;
                }
                return MyErrors.Count;
            }
        }

        protected void AddError(string ctmsg)
        {
            if (MyErrors == null)
            {
                MyErrors = new List<string>();
            }
            MyErrors.Add(ctmsg);
        }

        /// <summary>
        /// True only when MissingProcs exists and holds at least one name.
        /// </summary>
        public bool AnyMissingProcs()
        {
            try
            {
                if (MissingProcs == null)
                {
                    return false;
                }
                if (MissingProcs.Count > 0)
                {
                    return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                AddError(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// DoParamSearchAsync calls this with the failing command's text, which for a
        /// stored-procedure command is the procedure name.
        /// </summary>
        private void AddMissingProc(string procName)
        {
            try
            {

                if (MissingProcs == null)
                {
                    MissingProcs = new List<string>();
                }
                MissingProcs.Add(procName);
            }
            catch (Exception ex)
            {
                AddError(ex.Message);
            }
        }
        /// <summary>
        /// Fills MyDataSet table tbname from cmd and returns the number of rows filled. It returns
        /// -98 when the procedure does not exist, with the name also added to MissingProcs, and -99
        /// for any other error, which goes to MyErrors. A query with no rows succeeds with 0.
        /// </summary>
        public async Task<int> DoParamSearchAsync(string tbname, SqlCommand cmd)
        {

            try
            {
                // An empty name uses ctResults. A null name throws, is caught below and returns
                // -99.
                if (tbname.Length < 1)
                {
                    tbname = "ctResults";
                }
                if (MyDataSet == null)
                {
                    MyDataSet = new DataSet();
                }

                // Removing the old table first makes the fill replace earlier results instead of
                // appending rows to them.
                if (MyDataSet.Tables[tbname] != null)
                {
                    MyDataSet.Tables.Remove(tbname);
                }

                if (ctConn.State != ConnectionState.Open) { await ctConn.OpenAsync(); }
                SqlDataAdapter myFillDA = new SqlDataAdapter(cmd);
                // Fill returns the number of rows added to the table.
                int Ans = myFillDA.Fill(MyDataSet, tbname);
                ctConn.Close();

                // The command is disposed here, so callers cannot reuse it after this call.
                cmd.Dispose();
                myFillDA.Dispose();

                return Ans;
            }
            catch (SqlException sqex)
            {
                if (ctConn.State != ConnectionState.Closed)
                {
                    ctConn.Close();
                }
                // SQL Server raises error 2812 when a stored procedure cannot be found. That case
                // goes to MissingProcs instead of MyErrors and gets its own return code, -98.
                if (sqex.Number == 2812) { this.AddMissingProc(cmd.CommandText); return -98; }
                AddError(sqex.Message);
                return -99;
            }
            catch (Exception ex)
            {
                if (ctConn.State != ConnectionState.Closed)
                {
                    ctConn.Close();
                }
                AddError(ex.Message);
                return -99;
            }
        }

        /// <summary>
        /// takes a Sql Update, Insert or Delete command executes it and returns the number of rows affected
        /// </summary>
        /// <param name="dc">The SqlCommand</param>
        /// <returns>the number of rows affected by the sql commend</returns>
        public async Task<int> ExecuteCommandAsync(SqlCommand dc)
        {


            // Exceptions from opening the connection or beginning the transaction occur before the
            // try and reach the caller; every caller in this class wraps the call in its own try.
            // Commands built by CreateCommand arrive with the connection already open, so this
            // check skips opening for them.
            if (ctConn.State != System.Data.ConnectionState.Open) { ctConn.Open(); }

            // Each command runs in its own transaction on the shared connection, so separate calls
            // are separate units of work.
            SqlTransaction trans = ctConn.BeginTransaction();
            dc.Transaction = trans;
            try
            {
                int ans = await dc.ExecuteNonQueryAsync();
                // Commit must come before Close, because closing a connection with a pending
                // transaction rolls that transaction back.
                trans.Commit();
                ctConn.Close();
                return ans;
            }
            catch (Exception ex)
            {
                try
                {
                    // On failure the transaction is rolled back and -1 is returned. If the
                    // rollback itself throws, only that error is recorded and -2 is returned. A
                    // successful statement can also return -1 when it reports no row count, which
                    // callers must allow for.
                    trans.Rollback();
                }
                catch (Exception ex2)
                {
                    AddError(ex2.Message);
                    return -2;
                }

                AddError(ex.Message);
                return -1;
            }
            finally
            {
                // Closes the connection on every path, including the returns from the catch.
                if (ctConn.State != ConnectionState.Closed) { ctConn.Close(); }
            }
        }

        /// <summary>
        /// Runs one SQL string through ExecuteCommandAsync. It returns true even when the SQL
        /// fails, because ExecuteCommandAsync records that failure in MyErrors instead of throwing.
        /// It returns false only when an exception reaches this method.
        /// </summary>
        public async Task<bool> ExecuteSimpleSQL(string sql)
        {
            try
            {
                bool ans = true;
                SqlCommand cmd = CreateCommand(sql);
                await ExecuteCommandAsync(cmd);

                return ans;
            }
            catch (Exception ex)
            {
                AddError(ex.Message + " in ExecuteSimpleSQL");
                return false;
            }
        }

        //utilities
        private SqlCommand CreateCommand(string sql)
        {
            try
            {
                // Opens the shared connection before creating the command. Open throws on a
                // connection that is already open, in which case the error is recorded and null is
                // returned, so callers expect a closed connection on entry.
                this.ctConn.Open();
                SqlCommand cmd = new SqlCommand(sql, ctConn);
                return cmd;
            }
            catch (Exception ex)
            {
                AddError(ex.Message);
                return null;
            }

        }

        /// <summary>
        /// Returns s parsed as an int, or 0 for null, empty, non-numeric or out-of-range text, so 0
        /// is also the answer for unparsable input: "42" gives 42, while "4.2" and "abc" give 0.
        /// </summary>
        public int ctIsNumeric(string s)
        {
            try
            {
                if (s == null) { return 0; }
                if (s.Length < 1)
                {
                    return 0;
                }
                int x = 0;
                int.TryParse(s, out x);
                return x;
            }
            catch (Exception ex)
            {
                AddError(ex.Message);
                return 0;
            }
        }
        /// <summary>
        /// Returns the text between the first strStart and the next strEnd after it, or an empty
        /// string when either is absent. Example: ("a[b]c", "[", "]") gives "b".
        /// </summary>
        public string getBetweenWords(string strSource, string strStart, string strEnd)
        {

            if (strSource.Contains(strStart) && strSource.Contains(strEnd))
            {
                int Start, End;
                Start = strSource.IndexOf(strStart, 0) + strStart.Length;
                // End is searched only after Start, while the test above looks anywhere in the
                // source, so strEnd must occur after strStart for Substring to receive a valid
                // length.
                End = strSource.IndexOf(strEnd, Start);
                return strSource.Substring(Start, End - Start);
            }
            else
            {
                return "";
            }
        }
        /// <summary>
        /// Returns everything after the first case-sensitive occurrence of strStart, or an empty
        /// string when it is absent; ("xASy", "AS") gives "y".
        /// </summary>
        public string getAfterWord(string strSource, string strStart)
        {

            if (strSource.Contains(strStart))
            {
                int Start, End;
                Start = strSource.IndexOf(strStart, 0) + strStart.Length;
                End = strSource.Length;
                return strSource.Substring(Start, End - Start);
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Drops the table and returns true when it no longer exists afterwards, so dropping a
        /// table that never existed also returns true.
        /// </summary>
        public async Task<bool> DeleteTable(string tbName)
        {
            try
            {
                string sql = "DROP TABLE [" + tbName?.Replace("]", "]]") + "]";
                bool ans = true;
                SqlCommand cmd = CreateCommand(sql);
                await ExecuteCommandAsync(cmd);

                ans = !await DoesTableExist(tbName);
                return ans;

            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return false;
            }
        }
        /// <summary>
        /// Drops the procedure with the same bracket quoting as DeleteTable and returns true when
        /// it no longer exists. CreateProcFromDefAndQuery calls it before recreating a procedure.
        /// </summary>
        public async Task<bool> DeleteProc(string procName)
        {
            try
            {
                string sql = "DROP PROC [" + procName?.Replace("]", "]]") + "]";
                bool ans = true;
                SqlCommand cmd = CreateCommand(sql);
                await ExecuteCommandAsync(cmd);

                ans = !await DoesProcExist(procName);
                return ans;

            }
            catch (Exception ex)
            {
                this.AddError(ex.Message);
                return false;
            }
        }
        /// <summary>
        /// Looks the name up among user tables (xType 'U') with a parameterised query and returns
        /// true only when the returned name equals tbName exactly. The C# comparison is
        /// case-sensitive, so a name that the database matched under a case-insensitive collation
        /// but that is spelled with other letter case gives false. A null name gives false.
        /// </summary>
        public async Task<bool> DoesTableExist(string tbName)
        {
            try
            {
                string sql = "select name from SysObjects where xType='U' and name = @name order by name";
                bool ans = false;
                SqlCommand cmd = new SqlCommand(sql, ctConn);
                cmd.Parameters.Add(new SqlParameter("@name", (object)tbName ?? DBNull.Value));
                string chk = await this.GetOneValueAsync(cmd);
                if (chk == tbName) { ans = true; }

                return ans;
            }
            catch (Exception ex)
            {
                AddError(ex.Message);
                return false;
            }

        }
        /// <summary>
        /// Performs the same check as DoesTableExist for stored procedures (xType 'P').
        /// CreateProcFromDefAndQuery and DeleteProc use it to confirm that their DDL took effect.
        /// </summary>
        public async Task<bool> DoesProcExist(string procName)
        {
            try
            {
                string sql = "select name from SysObjects where xType='P' and name = @name order by name";
                bool ans = false;
                SqlCommand cmd = new SqlCommand(sql, ctConn);
                cmd.Parameters.Add(new SqlParameter("@name", (object)procName ?? DBNull.Value));
                string chk = await GetOneValueAsync(cmd);
                if (chk == procName) { ans = true; }

                return ans;
            }
            catch (Exception ex)
            {
                AddError(ex.Message);
                return false;
            }

        }
    }
}
