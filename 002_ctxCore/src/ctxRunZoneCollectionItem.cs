/*
 * Holds one named shape within a collection. Strings default to empty, and nothing here parses or
 * validates ShapeWKT.
 */
using ctxCore.Models;

namespace ctxCore
{
    public class ctxRunZoneCollectionItem
    {
        public virtual long ShapeId { get; set; }
        public virtual string CollectionName { get; set; } = string.Empty;
        public virtual long CollectionItemId { get; set; }
        public virtual string ShapeName { get; set; } = string.Empty;
        public virtual string LayerColorName { get; set; } = string.Empty;
        public virtual string ShapeWKT { get; set; } = string.Empty;


    }
}
