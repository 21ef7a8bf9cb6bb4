/*
 * Describes one fleet vehicle by registration, number and text fields, and holds its
 * ctxVehicleJourney list, which is null until a caller assigns one.
 */
using System.Collections.Generic;

namespace ctxCore.CtxModels
{
   public class ctxFleetVehicle
    {
        public virtual string RegNo { get; set; }
        public virtual long VehNo { get; set; }
        public virtual string DiaryDescription { get; set; }
        public virtual string VehCategory { get; set; }
        public virtual string VehType { get; set; }
        public virtual string FullSeating { get; set; }
        public virtual List<ctxVehicleJourney> Journeys { get; set; }


    }
}
