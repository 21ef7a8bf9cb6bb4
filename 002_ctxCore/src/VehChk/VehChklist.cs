/*
 * VehChkList wraps VehChkListItem summaries under one project and user, and Items starts null.
 * CheckProgress is a long that can be cast to VehChkConstants.VehCheckProgress, so 20 gives
 * Finished.
 */
using System;
using System.Collections.Generic;

namespace ctxCore.VehChk
{
       public class VehChkList
    {
        public virtual string ProjectName { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string DisplayName { get; set; }
        public virtual string VehChkRole { get; set; }
        public virtual string UserRef { get; set; }
        public virtual List<ctxCore.VehChk.VehChkListItem> Items { get; set; }

    }

       public class VehChkListItem
    {
        public virtual string CheckId { get; set; }
        public virtual long CheckNr { get; set; }
        public virtual string RegNo { get; set; }
        public virtual string DriverName { get; set; }
        public virtual DateTime CheckStart { get; set; }
        public virtual DateTime CheckFinish { get; set; }
        public virtual DateTime Submitted { get; set; }
        public virtual long CheckProgress { get; set; }


    }
}
