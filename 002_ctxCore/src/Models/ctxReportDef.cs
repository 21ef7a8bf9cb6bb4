/*
 * Describes one report definition and turns its parameter strings into ctxParam objects.
 * ReportParams and SuccessParams each hold a '|'-separated list of comma-separated tokens;
 * ExtractReportParams picks one string, splits it, and hands each segment to CreateParamElement,
 * which chooses a type and a default caption from the first two characters of the name. Setting
 * WorkingTableName can also set WorkingDataSourceName, so when both are given they must be
 * assigned in that order. Any exception raised inside the parsing methods is rethrown unchanged.
 */
using System;
using System.Collections.Generic;

namespace ctxCore.Models
{
   public class ctxReportDef
    {
        /// <summary>
        /// Backing field for WorkingTableName; it starts empty, and the setter never stores null
        /// because a null value throws in Split first.
        /// </summary>
        private string workingTableName = "";
        #region BasicFields

        public virtual long ReportId { get; set; }
        public virtual string ReportName { get; set; } = "";
        public virtual string MenuName { get; set; } = "";
        /// <summary>
        /// Uses the numbered ctxReportTypes enum; ctxReportMenuItem carries a value of the same
        /// type for its whole group.
        /// </summary>
        public virtual ctxReportingOptions.ctxReportTypes ReportType { get; set; }
        /// <summary>
        /// ctxReportMenuItem.GetMySubReports finds this report only when IsSubReport is true and
        /// ParentReportName equals the parent's name exactly.
        /// </summary>
        public virtual bool IsSubReport { get; set; }
        public virtual string ParentReportName { get; set; } = "";
        public virtual string ProcName { get; set; } = "";
        public virtual string SuccessProcName { get; set; } = "";
        /// <summary>
        /// Parameter list text read by ExtractReportParams; for example "SD,0,From|FD,0,To" gives a
        /// Date parameter captioned From and a Date parameter captioned To.
        /// </summary>
        public virtual string ReportParams { get; set; } = "";
        /// <summary>
        /// Uses the same format as ReportParams and is read when ExtractReportParams is called with
        /// true, or through ExtractSucessParams.
        /// </summary>
        public virtual string SuccessParams { get; set; } = "";
        public virtual string CtId { get; set; } = "";
        public virtual long ctStatus { get; set; }
        public virtual string ctStaff { get; set; } = "";
        public virtual string ReportNotes { get; set; } = "";
        public virtual string ReportFileName { get; set; } = "";
        public virtual string RecordReportName { get; set; } = "";
        public virtual string WorkspaceName { get; set; } = "";

        /// <summary>
        /// Accepts either "table" or "table|source", but the getter returns only the table part.
        /// </summary>
        public virtual string WorkingTableName
        {

            get
            {
                return this.workingTableName;
            }
            set
            {
                // Example: "Trips|Main" splits into two parts, giving table "Trips" and source
                // "Main"; "A|B|C" keeps A and B and drops C.
                string[] dt = value.Split('|');
                if (dt.Length > 1)
                {

                    this.workingTableName = dt[0];
                    this.WorkingDataSourceName = dt[1];
                }
                else {

                    // Without a '|' the data source is reset to empty, so assigning a plain table
                    // name clears any source set earlier, including one set directly on
                    // WorkingDataSourceName.
                    this.WorkingDataSourceName = "";
                    this.workingTableName = value;
                }
            }
        }

        public virtual string MainProcSQL { get; set; } = "";
        public virtual string SuccessProcSQL { get; set; } = "";
        /// <summary>
        /// The WorkingTableName setter also writes this value, so set it after WorkingTableName
        /// when both are assigned, or the setter overwrites it.
        /// </summary>
        public virtual string WorkingDataSourceName { get; set; } = "";
        public virtual DateTime DateCreated { get; set; }
        public virtual DateTime LastEdit { get; set; }
        #endregion  BasicFields
        #region MyMethods
        /// <summary>
        /// Maps one split token array to a parameter. Index 0 is the name, and its first two
        /// characters pick the case. Index 1 is a code type that only the SE, CN and CD cases
        /// parse. Index 2, when present and non-empty, replaces the default caption. The method
        /// returns null only for a null array.
        /// </summary>
        public virtual ctxParam CreateParamElement(string[] paramStrings)
        {
            try
            {
                ctxParam aParam;
                // A null array yields null, which ExtractReportParams skips rather than adds.
                if (paramStrings == null) { return null; }
                aParam = new ctxParam();
                // Matching is case-sensitive and uses only two characters, so "SDate" and "SD"
                // both take the SD case while "sd" falls to default. The name needs at least two
                // characters; a shorter one makes Substring throw, and the catch rethrows that
                // exception.
                switch (paramStrings[0].Substring(0, 2))
                {
                    // Every case copies the full token as ParamName; UD and ID differ only in
                    // their default caption.
                    case "UD":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "bigint";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "User Id";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "ID":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "bigint";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Record Id";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    // This is one of the three cases that read index 1: ["SE1","5"] gives CodeType
                    // 5, while ["SE1","x"] or ["SE1"] gives 0.
                    case "SE":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "varchar(50)";
                        if (paramStrings.Length > 1) { aParam.CodeType = ctIsNumeric(paramStrings[1]); }
                        aParam.ParamCaption = "Value";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "ZN":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "varchar(50)";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Zone";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    // VN and VR produce identical parameters; VE differs from them only by its
                    // bigint type.
                    case "VN":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "varchar(50)";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Vehicle";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "VR":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "varchar(50)";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Vehicle";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "VE":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "bigint";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Vehicle";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "SN":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "varchar(50)";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Option";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "SV":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "bigint";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Service";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    // CI and CO share the caption Company, but CI is bigint and CO is varchar(50).
                    case "CI":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "bigint";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Company";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "CO":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "varchar(50)";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Company";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    // CN pairs an int type with the code type from index 1; CD below does the same
                    // with varchar(50).
                    case "CN":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "int";
                        if (paramStrings.Length > 1) { aParam.CodeType = ctIsNumeric(paramStrings[1]); }
                        aParam.ParamCaption = "Option";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "CD":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "varchar(50)";
                        if (paramStrings.Length > 1) { aParam.CodeType = ctIsNumeric(paramStrings[1]); }
                        aParam.ParamCaption = "Option";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    // SD and FD give Date types, while SC and FC give DateTime with the same
                    // captions; DT is a DateTime captioned Date.
                    case "SD":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "Date";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Start Date";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "SC":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "DateTime";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Start Date";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "DT":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "DateTime";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Date";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "FD":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "Date";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Finish Date";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "FC":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "DateTime";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Finish Date";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    // ST and FT are the two cases that use the Time type name.
                    case "ST":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "Time";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Start Time";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "FT":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "Time";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Finish Time";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    // PP yields exactly what the default case yields for an unknown prefix.
                    case "PP":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "varchar(50)";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Value";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "RT":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "int";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "RequestType";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    // ND, NR and NS map to float, bigint and int, with the captions Decimal,
                    // Integer and SmallInteger.
                    case "ND":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "float";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Decimal";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "NR":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "bigint";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Integer";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    case "NS":
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "int";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "SmallInteger";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                    // Any other prefix, including a lowercase one, becomes a varchar(50) parameter
                    // captioned Value with code type 0.
                    default:
                        aParam.ParamName = paramStrings[0];
                        aParam.ParamType = "varchar(50)";
                        aParam.CodeType = 0;
                        aParam.ParamCaption = "Value";
                        if (paramStrings.Length > 2)
                        {
                            if (!string.IsNullOrEmpty(paramStrings[2])) { aParam.ParamCaption = paramStrings[2]; }
                        }
                        break;
                }
                return aParam;
            }
            catch (Exception eX)
            {
                // The exception is read into a local and then rethrown with throw;, which keeps
                // the original stack trace for the caller.
                string s = eX.Message;
                throw;
            }
        }
        /// <summary>
        /// Builds the parameter list from the main or the success parameter string. The result is a
        /// new list on every call, and it is empty, never null, when the source string is null,
        /// empty or one character long.
        /// </summary>
        public virtual List<ctxParam> ExtractReportParams(bool GetSuccessParams = false)
        {
            try
            {
                string s = this.ReportParams;
                if (GetSuccessParams) { s = this.SuccessParams; }
                List<ctxParam> paramLst = new List<ctxParam>();
                if (!string.IsNullOrEmpty(s))
                {
                    // A one-character string is skipped entirely, so "X" returns an empty list
                    // rather than a parameter named X.
                    if (s.Length > 1)
                    {
                        // Each '|' segment becomes one parameter, in order. An empty segment, such
                        // as one after a trailing '|', reaches CreateParamElement as an empty
                        // name, fails in Substring and is rethrown.
                        foreach (string n in s.Split('|'))
                        {
                            // Commas split name, code type and caption, so a caption cannot itself
                            // contain a comma; tokens after index 2 are ignored.
                            string[] pStrings = n.Split(',');
                            ctxParam pm = CreateParamElement(pStrings);
                            if (pm != null) { paramLst.Add(pm); }
                        }
                    }
                }
                return paramLst;
            }
            catch (Exception eX)
            {
                string s = eX.Message;
                throw;
            }
        }
        /// <summary>
        /// Shorthand for ExtractReportParams(true), which reads SuccessParams.
        /// </summary>
        public virtual List<ctxParam> ExtractSucessParams()
        {
            return ExtractReportParams(true);
        }

        /// <summary>
        /// Turns a code-type token into an int: "12" gives 12, while null, "", "abc" or a number
        /// beyond int range give 0, since TryParse leaves 0 on failure.
        /// </summary>
        private int ctIsNumeric(string s)
        {
            try
            {
                if (s == null) { return 0; }
                if (s.Length < 1) return 0;
                int x = 0;
                int.TryParse(s, out x);
                return x;
            }
            catch (Exception X)
            {
                return 0;
            }
        }
        #endregion  MyMethods
    }
}
