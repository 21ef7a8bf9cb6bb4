/*
 * Models a monitoring form as a tree: a ctxMonitoring owner holds sections, and each section holds
 * items. Both count properties are recomputed on every read and return 0 while their list is null,
 * so counts can be read before the lists are assigned.
 */
using System;
using System.Collections.Generic;

namespace ctxCore.Models
{
   public class ctxMonitoring
    {
        public long MonitoringId { get; set; }
        public long OwnerId { get; set; }
        public int OwnerType { get; set; }

        public int ModelType { get; set; }

        public string OwnerName { get; set; } = string.Empty;

        public List<ctxMonitoringSection> Sections { get; set; }
        public telriNexRecordFields StandardRecordFields { get; set; }

        /// <summary>
        /// Read-only: a null Sections list gives 0, and a list of three sections gives 3.
        /// </summary>
        public int SectionCount
        {
            get
            {
                if (Sections == null) { return 0; }
                else
                {
                    return Sections.Count;
                }
            }
        }







    }

    public class ctxMonitoringItem
    {
        public virtual int ItemValue { get; set; }
        public virtual int ItemIndex { get; set; }
        public virtual long ItemId { get; set; }
        public virtual string ItemText { get; set; } = string.Empty;
        public virtual string ItemRules { get; set; } = string.Empty;
        public virtual object Tag{ get; set; }
        public virtual bool IsDateRange { get; set; }
        /// <summary>
        /// These are plain ints that default to 0; nothing here checks that MinAge is below MaxAge.
        /// </summary>
        public virtual int MinAge { get; set; }
        public virtual int MaxAge { get; set; }

    }
    public class ctxMonitoringSection
    {
        public virtual long SectionId { get; set; }
        public virtual string SectionName { get; set; } = string.Empty;
        public virtual object tag { get; set; }
        public virtual List<ctxMonitoringItem> Items { get; set; }
        public virtual int SectionIndex { get; set; }
        /// <summary>
        /// The type is nullable, yet it starts as DateTime.MinValue rather than null, so an
        /// unassigned section reports MinValue.
        /// </summary>
        public virtual DateTime? DateOfBirth { get; set; } = DateTime.MinValue;
        public virtual bool IsDateOfBith { get; set; }

        public int ItemCount
        {
            get
            {
                if (Items == null) { return 0; }
                else
                {
                    return Items.Count;
                }
            }
        }


    }
}
