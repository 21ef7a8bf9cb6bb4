/*
 * Carries the inputs of a routing request from a list of origin points to a list of destination
 * points, with travel mode, time window, distance figures and vehicle size limits. Both point
 * lists start null, and no member computes or checks anything.
 */
using System;
using System.Collections.Generic;

namespace ctxCore.Models
{
   public class ctxMatrixRouteRequest
    {
        public virtual string RouteType { get; set; }
        public virtual string TravelMode { get; set; }
        public virtual string WaitURL { get; set; }

        public virtual DateTime Start { get; set; }
        public virtual DateTime Finish { get; set; }
        public virtual Boolean CalcBackwards { get; set; }
        public virtual double Miles { get; set; }
        public virtual double Kilometers { get; set; }
        public virtual string VehicleType { get; set; }

        public virtual List<ctxPoint> OriginPoints { get; set; }
        public virtual List<ctxPoint> DestinationPoints { get; set; }

        public virtual int VehicleAxleWeight { get; set; }
        public virtual float VehicleHeight { get; set; }
        public virtual float VehicleLength { get; set; }
        public virtual float VehicleWidth { get; set; }

    }
}
