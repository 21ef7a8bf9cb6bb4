/*
 * List entry for a model. Strings default to empty and LastEdit defaults to DateTime.MinValue
 * until set.
 */
using System;

namespace ctxCore
{
    public class rtModelListItem
    {
        public virtual string ModelId { get; set; } = "";
        public virtual string ModelName { get; set; } = "";
        public virtual DateTime LastEdit { get; set; } = DateTime.MinValue;
        public virtual string ctStaff { get; set; } = "";
    }
}
