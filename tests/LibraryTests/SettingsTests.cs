/*
 * Exercises ctxSettingsManager over a DataFactory with an empty connection string. It covers the
 * code-list lookup before and after AppCodes is assigned, and a workspace refresh whose failure is
 * counted by the manager but not by the DataFactory.
 */
using ctxDBS;
using telriNex.Models;
using telriNex.ViewModels;
using static ctxCore.CtxModels.ctxConstants;

public class SettingsTests
{
    [Fact]
    public void CodeListsHoldOneParentTypeInIndexOrder()
    {
        var mgr = new ctxSettingsManager(new DataFactory(""));
        // With no codes loaded, GetCodeList returns null and records exactly one system error.
        Assert.Null(mgr.GetCodeList(ctxCodeTypes.ctxZones));
        Assert.Equal(1, mgr.SystemErrorCount());
        // The codes are out of index order and mixed with a services code, so the result shows
        // both filtering and sorting: ctParent keeps only the zones, and ctIndex orders them as A
        // (1) then B (2). S is dropped.
        mgr.AppCodes = new List<AppCode>
        {
            new AppCode { ctCode = "B", ctIndex = 2, ctParent = ctxCodeTypes.ctxZones },
            new AppCode { ctCode = "S", ctIndex = 0, ctParent = ctxCodeTypes.ctxServices },
            new AppCode { ctCode = "A", ctIndex = 1, ctParent = ctxCodeTypes.ctxZones },
        };
        Assert.Equal(new[] { "A", "B" }, mgr.GetCodeList(ctxCodeTypes.ctxZones).Select(c => c.ctCode));
    }

    [Fact]
    public async Task WorkspaceRefreshStopsAtTheFirstFailingStage()
    {
        var db = new DataFactory("");
        var mgr = new ctxSettingsManager(db);
        // The refresh returns false and the manager counts at least one error, while the
        // DataFactory's own error count stays at zero.
        Assert.False(await mgr.RefreshWorkspace(new galretiaSystemSQLWorkspace()));
        Assert.True(mgr.SystemErrorCount() > 0);
        Assert.Equal(0, db.ErrorCount());
    }
}
