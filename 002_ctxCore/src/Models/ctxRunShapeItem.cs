/*
 * Holds one named shape with its geometry as WKT text, counts of catchments and legs, a colour
 * name, a status and audit fields. Strings start empty and both dates start at DateTime.MinValue,
 * so a newly created item has no null members.
 */
using System;

namespace ctxCore.Models
{
   public class ctxRunShapeItem
    {
        public virtual long ShapeId { get; set; }
        public virtual string ShapeName { get; set; } = string.Empty;
        public virtual string ShapeDesc { get; set; } = string.Empty;
        public virtual string ShapeWKT { get; set; } = string.Empty;
        public virtual int NrCatchments { get; set; }
        public virtual int NrLegs { get; set; }
        public virtual DateTime LastEdit { get; set; } = DateTime.MinValue;
        public virtual int ctStatus { get; set; }
        public virtual DateTime DateCreated { get; set; } = DateTime.MinValue;
        public virtual string ctStaff { get; set; } = string.Empty;
        public virtual string ShapeColorName { get; set; } = string.Empty;

    }
}
