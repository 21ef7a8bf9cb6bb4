/*
 * Flat record that puts project contact, rule and profile strings beside one UserRef and
 * VehChkRole. There are no initializers, so every string starts null and IsCtxProject starts
 * false, and nothing here parses the rule or profile strings.
 */
using ctxCore.Models;
namespace ctxCore.VehChk
{
    public class VehChkProject
    {
        public virtual string ProjectName { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string DisplayName { get; set; }
        public virtual string VehChkRole { get; set; }
        public virtual string UserRef { get; set; }
        public virtual string ImageFolder { get; set; }
        public virtual string ProjectPhone { get; set; }        
        public virtual string ProjectWebsite { get; set; }
        public virtual string ProjectEmail { get; set; }
        public virtual string ProjectScheduleRules { get; set; }
        public virtual string ProjectGeneralRules { get; set; }
        public virtual bool IsCtxProject { get; set; }
        public virtual string UserGeneralProfile { get; set; }
        public virtual string UserAppProfile { get; set; }
        public virtual string  AppPlatforms { get; set; }

    }

}
