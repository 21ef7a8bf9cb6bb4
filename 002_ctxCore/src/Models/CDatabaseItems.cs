using System;
using ctxCore.CtxModels;
using ctxCore.Models;

namespace ctxCore.Models {
    // item to implement Start, Finish, Description, EventType, Notes
    public class StaffDiaryEvent {
        /// <summary>
        /// Start and Finish default to DateTime.MinValue, so an unsaved event has both set to the
        /// same minimum value.
        /// </summary>
        public virtual DateTime Start { get; set; } = DateTime.MinValue;
        public virtual DateTime Finish { get; set; } = DateTime.MinValue;
        public virtual string Description { get; set; } = string.Empty;
        public virtual string EventType { get; set; } = string.Empty;
        public virtual string Notes { get; set; } = string.Empty;
        public virtual long DiaryId { get; set; }
        public virtual long ProvId { get; set; }
        public virtual int ctStatus { get; set; }
        /// <summary>
        /// ReqString and LastEditString hold text forms of values, not DateTime, so they are not
        /// sorted by date.
        /// </summary>
        public virtual string ReqString { get; set; } = string.Empty;
        public virtual string Location { get; set; } = string.Empty;
        public virtual string LastEditString { get; set; } = string.Empty;
        /// <summary>
        /// Available is false unless set, so a new event marks the staff member as unavailable by
        /// default.
        /// </summary>
        public virtual bool Available { get; set; } = false;
        public virtual string ctReason { get; set; } = string.Empty;
    }


    /// <summary>
    /// For managing team connectivity and firing updates
    /// </summary>
    public class UserConnectionStatus {
        public virtual string UserRef { get; set; }
        public virtual string DisplayName { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual string HubName { get; set; }
        /// <summary>
        /// Arrived records when this connection joined the hub.
        /// </summary>
        public virtual DateTime Arrived { get; set; }
        // session id assigned by the primary SignalR (WebSocket) connection
        public virtual string ConnectionId { get; set; }
        // CTX, DRV, CMP
        public virtual string AppGroup { get; set; }
        // do they have the main CTX app connection
        public virtual bool CTX { get; set; }
        // do they have the driver app (GO D) app connection
        public virtual bool GOD { get; set; }
        // do they have the checker app (VCK) connection
        public virtual bool VCK { get; set; }
    }

    /// <summary>
    /// A wrapper class that allows support for collection groups.  These are user defined arbitary lists that accord with a particular
    /// value of UserType in the ctxStaff.Collections table. 
    /// </summary>
    public class UserCollectionItem {
        /// <summary>
        /// Each row ties one user to a named collection; the same collection name repeats across
        /// rows, one per member.
        /// </summary>
        public virtual long CollectionItemId { get; set; }
        public virtual string CollectionName { get; set; } = string.Empty;
        public virtual long UserId { get; set; }
        public virtual string ColorName { get; set; } = string.Empty;
        public virtual int UserType { get; set; }
        public virtual string UserName { get; set; } = string.Empty;
    }

    /// <summary>
    /// One summary row per collection, with UserCount holding the number of members.
    /// </summary>
    public class UserCollectionListItem {
        public virtual int UserCount { get; set; }
        public virtual string CollectionName { get; set; } = string.Empty;
        public virtual string ColorName { get; set; } = string.Empty;
    }
}
