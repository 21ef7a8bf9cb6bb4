/*
 * Checks, without a database, how a report definition turns its coded parameter string into typed
 * parameters, how a CREATE PROCEDURE statement is built from a definition and a query, and how a
 * flat list of definitions is grouped into menus by report type, workspace and record report name.
 * ctxReporting is built with an empty connection string, so the calls tested here run no SQL.
 */
using ctxCore.Models;
using ctxReportingCore;
using static ctxCore.Models.ctxReportingOptions;

public class ReportingTests
{
    /// <summary>
    /// Builds a definition with only the fields the menu test sets. Workspace and record report
    /// name default to empty, and every definition made here shares the menu name "Menu".
    /// </summary>
    static ctxReportDef Def(string name, ctxReportTypes tp, string ws = "", string rec = "", string menu = "Menu")
        => new ctxReportDef { ReportName = name, ReportType = tp, WorkspaceName = ws, RecordReportName = rec, MenuName = menu };

    [Fact]
    public void ReportParamsAreParsedFromTheCodedString()
    {
        // Three entries split on '|', each read as name, code and caption; the last has an empty
        // caption. The asserts show the name picks the SQL type (SD gives Date, CN gives int, BOB
        // gives varchar(50)), while the middle number is kept as CodeType, 12 for CN.
        var def = new ctxReportDef { ReportParams = "SD,0,From|CN,12,Purpose|BOB,1," };
        var p = def.ExtractReportParams();
        Assert.Equal(new[] { "SD", "CN", "BOB" }, p.Select(x => x.ParamName));
        Assert.Equal(new[] { "Date", "int", "varchar(50)" }, p.Select(x => x.ParamType));
        Assert.Equal(12, p[1].CodeType);
        Assert.Equal("From", p[0].ParamCaption);
    }

    [Fact]
    public void CreateProcSqlListsParamsButNotPP()
    {
        // PP is in the parameter string, yet the expected SQL declares only @SD and @FD. Each is
        // typed Date and followed by a space, and they are joined by a comma before AS, a blank
        // line and the query.
        var def = new ctxReportDef { ProcName = "dbo.Rep1", ReportParams = "PP,0,Id|SD,0,From|FD,0,To" };
        var sql = new ctxReporting("").GetCreateProcSQLFromDefAndQuery(def, "SELECT 1", false);
        // The expected text is written with \r\n and converted to Environment.NewLine, so the
        // assert matches the platform line ending the builder emits.
        Assert.Equal("CREATE PROCEDURE dbo.Rep1\r\n@SD Date ,\r\n@FD Date \r\nAS\r\n\r\nSELECT 1".Replace("\r\n", Environment.NewLine), sql);
    }

    [Fact]
    public void ReportMenusGroupDefinitionsByKind()
    {
        // Six definitions: two quick reports and one ctxWrite report in valroLia, a letter tied to
        // the Invoice record report, a build-invoices report in valroLia and a today's-items
        // report in workspace bob.
        var reps = new List<ctxReportDef>
        {
            Def("Q1", ctxReportTypes.QuickReport, "valroLia"), Def("Q2", ctxReportTypes.QuickReport, "valroLia"),
            Def("W1", ctxReportTypes.ctxWrite, "valroLia"), Def("L1", ctxReportTypes.Letters, "", "Invoice"),
            Def("B1", ctxReportTypes.BuildInvoicesReport, "valroLia"), Def("T1", ctxReportTypes.TodaysItemsReport, "bob"),
        };
        var menus = new ctxReporting("").GetCtxReportMenus(reps);
        // Q1 and Q2 share workspace and menu name, so they fall into a single menu group holding
        // Q1 then Q2 in list order.
        var quick = menus.GetWorkspaceQuickReports("valroLia", ctxReportTypes.QuickReport);
        Assert.Single(quick);
        Assert.Equal(new[] { "Q1", "Q2" }, quick[0].Reports.Select(r => r.ReportName));
        // The ctxWrite report in the same workspace is kept apart from the quick reports and is
        // found only by asking for its own type.
        Assert.Equal("W1", menus.GetWorkspaceQuickReports("valroLia", ctxReportTypes.ctxWrite).Single().Reports.Single().ReportName);
        Assert.Equal("L1", menus.GetRecordReportsReports("Invoice", ctxReportTypes.Letters).Single().Reports.Single().ReportName);
        Assert.Equal("B1", menus.BuildInvoicesMenu.Single().Reports.Single().ReportName);
        // Today's items are looked up by workspace: an empty name matches nothing, while bob finds
        // the one T1 entry.
        Assert.Empty(menus.GetTodayItems(""));
        Assert.Single(menus.GetTodayItems("bob"));
    }
}
