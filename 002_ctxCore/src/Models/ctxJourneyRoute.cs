/*
 * Describes one route between two ctxPoint ends with a time window, distance, vehicle type, flags
 * and two point lists, all as plain settable data.
 */
using System;
using System.Collections.Generic;

namespace ctxCore.Models
{
   public class ctxJourneyRoute
    {

        public virtual string RouteType { get; set; }
        public virtual DateTime Start { get; set; }
        public virtual DateTime Finish { get; set; }
        public virtual Boolean CalcBackwards { get; set; }
        /// <summary>
        /// Miles and Kilometers are stored separately, and nothing converts one into the other.
        /// </summary>
        public virtual double Miles { get; set; }
        public virtual double Kilometers { get; set; }
        public virtual string VehicleType { get; set; }
        public virtual Boolean SummaryOnly { get; set; }
        public virtual ctxPoint StartPoint { get; set; }
        public virtual ctxPoint EndPoint { get; set; }
        public virtual List<ctxPoint> RoutePoints { get; set; }
        public virtual List<ctxPoint> CalculatedRoutePoints { get; set; }
    }
}
