/*
 * Groups a list of ctxFleetVehicle under a category name and a colour name.
 */
using System.Collections.Generic;

namespace ctxCore.CtxModels
{
    public class ctxVehicleCategory
    {
        public virtual string CatName { get; set; }
        public virtual string CatColorName { get; set; }
        public virtual List<ctxFleetVehicle> Vehicles { get; set; }
    }



}
