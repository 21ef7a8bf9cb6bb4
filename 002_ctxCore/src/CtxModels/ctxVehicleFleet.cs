/*
 * Outermost level: a fleet list of categories, each holding vehicles.
 */
using System.Collections.Generic;

namespace ctxCore.CtxModels
{
  public class ctxVehicleFleet
    {
        public virtual List<ctxVehicleCategory> Fleet { get; set; }

    }
}
