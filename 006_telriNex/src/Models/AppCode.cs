using ctxCore.CtxModels;

namespace telriNex.Models
{
    /// <summary>
    /// One coded lookup (system code, charge rate, service, zone ...) as listed in combo boxes;
    /// a combo shows ctCode and a selection is read back through Value or ctIndex.
    /// </summary>
    public class AppCode
    {
        public long CodeId { get; set; }
        public int ctIndex { get; set; }
        public string ctCode { get; set; } = "";
        public string ctRules { get; set; } = "";
        public ctxConstants.ctxCodeTypes ctParent { get; set; }
        public string Value { get; set; } = "";
        public string BackColorName { get; set; } = "";
        public string ForeColorName { get; set; } = "";
        public System.Drawing.Color BackColor { get; set; } = System.Drawing.Color.White;
        public System.Drawing.Color ForeColor { get; set; } = System.Drawing.Color.Black;

        public override string ToString() => ctCode;
    }
}
