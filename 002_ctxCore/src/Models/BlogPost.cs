using System;
using ctxCore.Models;

namespace ctxCore.Models
{
    /// <summary>
    /// Strings have no defaults and are null until set; PostDate is DateTime.MinValue when unset.
    /// </summary>
    public class BlogPost
    {
        public virtual string PostTitle { get; set; }
        public virtual string PostSummary { get; set; }
        public virtual string PostURL { get; set; }
        public virtual DateTime PostDate { get; set; }
        public virtual string PostBody { get; set; }
        public virtual string Author { get; set; }
        public virtual string Tags { get; set; }
        public virtual bool HasFullText { get; set; }
        public virtual string PostKey { get; set; }
        public virtual string PostType { get; set; }

    }
}
