/*
 * Describes one report parameter; ctxReportDef.CreateParamElement fills name, type, caption and
 * code type, while ParamValue stays null.
 */
namespace ctxCore.Models
{
  public  class ctxParam
    {
        public virtual string ParamName { get; set; } = "";
        public virtual string ParamType { get; set; } = "";
        public virtual string ParamCaption { get; set; } = "";
        public virtual int CodeType { get; set; }
        public virtual object ParamValue { get; set; }

    }
}
