/*
 * Holds a list of report definitions, which the constructor creates empty so callers can add to it
 * at once.
 */
using System.Collections.Generic;
using System.Dynamic;
using ctxCore.Models;

namespace ctxReportingCore
{
    public class ctxReports
    {
        public List<ctxReportDef> AllReportDefs { get; set; }
        public ctxReports()
        {
            AllReportDefs = new List<ctxReportDef>();
            
        }
    }
}
