/*
 * Holds four lists of report menu items and answers lookups over them, each returning a new list
 * sorted by menu name. General menus are split by WorkspaceName: empty marks a general report, any
 * other value ties the item to a workspace. Record menus are keyed by RecordReportsName, and today
 * items are filtered per user. The lists are never created here, so each must be assigned before
 * any query reads it.
 */
using ctxCore.Models;
using System.Collections.Generic;
using System.Linq;

namespace ctxReportingCore
{
    public class ctxReportMenus
    {
        public List<ctxReportMenuItem> GeneralReportsMenus { get; set; }
        public List<ctxReportMenuItem> RecordReportMenus { get; set; }
        public List<ctxReportMenuItem> BuildInvoicesMenu { get; set; }
        public List<ctxReportMenuItem> TodayItemsMenus { get; set; }
        /// <summary>
        /// MenuName is matched exactly, so the sort only orders items that share one name, and the
        /// result may hold several items.
        /// </summary>
        public List<ctxReportMenuItem> GetGeneralReportMenuItem(string MenuName, ctxReportingOptions.ctxReportTypes tp)
        {
            var data = this.GeneralReportsMenus.Where(d => d.ReportType == tp && d.MenuName == MenuName)
                        .OrderBy(d => d.MenuName).ToList();
            return data;
        }
        public List<ctxReportMenuItem> GetGeneralReports (ctxReportingOptions.ctxReportTypes tp)
        {
            var data = this.GeneralReportsMenus.Where(d => d.ReportType == tp && d.WorkspaceName == "")
                        .OrderBy(d => d.MenuName).ToList();
            return data;

        }
        public List<ctxReportMenuItem> GetAllWorkspaceReports(ctxReportingOptions.ctxReportTypes tp)
        {
            // A null WorkspaceName also passes the != "" test, so such items are returned here and
            // not by GetGeneralReports.
            var data = this.GeneralReportsMenus.Where(d => d.ReportType == tp && d.WorkspaceName != "")
                        .OrderBy(d => d.MenuName).ToList();
            return data;

        }
        public List<ctxReportMenuItem> GetWorkspaceQuickReports(string ws, ctxReportingOptions.ctxReportTypes tp)
        {
            var data = this.GeneralReportsMenus.Where(d => d.ReportType == tp && d.WorkspaceName == ws)
                        .OrderBy(d => d.MenuName).ToList();
            return data;
        }
        public List<ctxReportMenuItem> GetRecordReportsReports(string ws, ctxReportingOptions.ctxReportTypes tp)
        {
            var data = this.RecordReportMenus.Where(d => d.ReportType == tp && d.RecordReportsName == ws)
                        .OrderBy(d => d.MenuName).ToList();
            return data;
        }
        /// <summary>
        /// Scans the matching menu items in MenuName order, and each item's Reports in stored
        /// order, returning the first definition whose ReportName matches. If two menus hold the
        /// same report name, the menu sorted first wins; null comes back when nothing matches.
        /// </summary>
        public ctxReportDef GetSpecificRecordReportsReport(string ws, ctxReportingOptions.ctxReportTypes tp, string ReportName)
        {
            var data = this.RecordReportMenus.Where(d => d.ReportType == tp && d.RecordReportsName == ws)
                        .OrderBy(d => d.MenuName).ToList();
            foreach (var itm in data)
            {
                foreach (var cm in itm.Reports)
                {
                    if (cm.ReportName == ReportName)
                        return cm;
                }
            }
            return null;
        }
        /// <summary>
        /// Unlike GetRecordReportsReports, this ignores report type and returns every menu item for
        /// the record-report name.
        /// </summary>
        public List<ctxReportMenuItem> GetRecordReportsWorksheets(string ws)
        {
            var data = this.RecordReportMenus.Where(d => d.RecordReportsName == ws)
                        .OrderBy(d => d.MenuName).ToList();
            return data;
        }
        public List<ctxReportMenuItem> GetAllRecordReportsReports(ctxReportingOptions.ctxReportTypes tp)
        {
            var data = this.RecordReportMenus
                        .Where(d => d.ReportType == tp && d.RecordReportsName != "")
                        .OrderBy(d => d.RecordReportsName).ThenBy(d => d.MenuName)
                      .ToList();
            return data;
        }
        /// <summary>
        /// Distinct keeps each non-empty RecordReportsName once, so several menu items for one
        /// record type yield a single entry.
        /// </summary>
        public List<string> GetUsedRecordReportRecordTypes()
        {
            var data = this.RecordReportMenus
                         .Where(d => d.RecordReportsName != "")
                         .OrderBy(d => d.RecordReportsName).ThenBy(d => d.MenuName).Select(d => d.RecordReportsName)
                       .Distinct().ToList();
            return data;
        }
        public List<string> GetUsedWorkspaces()
        {
            var data = this.GeneralReportsMenus
                         .Where(d => d.WorkspaceName != "")
                      .OrderBy(d => d.WorkspaceName).ThenBy(d => d.MenuName).Select(d => d.WorkspaceName)
                    .Distinct().ToList();
            return data;
        }
            /// <summary>
            /// A non-empty user name gets shared items (empty WorkspaceName) plus those whose
            /// WorkspaceName equals the user, and an empty name gets shared items only. A null
            /// UserName takes the first branch and then also matches items whose WorkspaceName is
            /// null.
            /// </summary>
            public List<ctxReportMenuItem> GetTodayItems(string UserName)
        {
            if (UserName != "")
            {
                var data = this.TodayItemsMenus
                    .Where(d => d.WorkspaceName == "" || d.WorkspaceName == UserName)
                    .OrderBy(d => d.MenuName).ToList();
                return data;
            }
            else
            {
                var data = this.TodayItemsMenus.Where(d => d.WorkspaceName == "")
                    .OrderBy(d => d.MenuName).ToList();
                return data;
            }
        }
    }
}
