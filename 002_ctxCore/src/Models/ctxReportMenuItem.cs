/*
 * Groups report definitions under one menu entry and splits them into main reports and sub-reports
 * by IsSubReport, linking each sub-report to its parent through ParentReportName. The two list
 * methods sort by MenuName and need Reports to be set, while the two count methods return 0 when
 * Reports is null.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace ctxCore.Models
{
   public class ctxReportMenuItem
    {
        public virtual string MenuName { get; set; }
        public virtual string ItemName { get; set; }
        public virtual List<ctxReportDef> Reports { get; set; }
        public virtual ctxReportingOptions.ctxReportTypes ReportType { get; set; }
        public virtual string RecordReportsName { get; set; }
        public virtual string WorkspaceName { get; set; }
        public virtual List<ctxReportDef> GetMySubReports(string repName)
        {
            // Matching uses exact, case-sensitive string equality, so the parent "Trips" does not
            // match "trips"; each call returns a new sorted list.
            return Reports.Where((ctxReportDef d) => d.ParentReportName == repName && d.IsSubReport).OrderBy((ctxReportDef d) => d.MenuName).ToList();
        }
        public virtual List<ctxReportDef> GetMyMainReports()
        {
            return Reports.Where((ctxReportDef d) => !d.IsSubReport).OrderBy((ctxReportDef d) => d.MenuName).ToList();
        }
        public virtual int GetMainReportCount()
        {
            if (this.Reports != null) { return this.Reports.Count((ctxReportDef y) => !y.IsSubReport); }
            else { return 0; }
        }
        public virtual int GetSubReportCount()
        {
            if (this.Reports != null) { return this.Reports.Count((ctxReportDef y) => y.IsSubReport); }
            else { return 0; }
        }

    }
}
