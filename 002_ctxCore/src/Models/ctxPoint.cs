/*
 * Defines a point with float latitude and longitude, an id, a time and two long counters, plus a
 * subclass that adds display and grouping details for one item. In ctxPointExtended the string
 * members start empty except ColorName, which starts as "White", and the numeric members start at
 * zero.
 */
using System;
using System.Text.Json.Serialization;

namespace ctxCore.Models
{
   public class ctxPoint
    {
        

        public virtual float latitude { get; set; }
        public virtual float longitude { get; set; }
        public virtual long PointId { get; set; }

        public virtual long Seconds { get; set; }

        public virtual long Distance { get; set; }
        public virtual string CtId { get; set; }
        public virtual DateTime PointTime { get; set; }


    }

    /// <summary>
    /// As a subclass, an extended point can be stored in any List&lt;ctxPoint&gt;, such as
    /// ctxJourneyRoute.RoutePoints.
    /// </summary>
    public class ctxPointExtended : ctxPoint
    {
        public virtual string ItemName { get; set; } = "";
        public virtual string GroupName { get; set; } = "";
        public virtual string ColorName { get; set; } = "White";
        public virtual int ItemIndex { get; set; }

        public virtual int ItemMinutes { get; set; }
        public virtual double ItemDistance { get; set; }
        public virtual string h3Index { get; set; } = "";

        public virtual int Seats { get; set; }
        public virtual int Wheelchairs { get; set; }
        public virtual long UserId { get; set; }
        public virtual string ItemAddress { get; set; } = "";
        public virtual double ItemDirection { get; set; }
    }
}
