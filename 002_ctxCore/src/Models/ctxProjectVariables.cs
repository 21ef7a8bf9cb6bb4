/*
 * Hold shared record bookkeeping fields and an error list. ctxSystemErrors can only change its
 * list through its own methods, and the list can be null.
 */
using System;
using System.Collections.Generic;

namespace ctxCore.Models {
    public class telriNexRecordFields {
        public virtual int ctStatus { get; set; }
        public virtual DateTime LastEdit { get; set; }
        public virtual DateTime DateCreated { get; set; }
        public virtual string CtId { get; set; }
        public virtual string ctStaff { get; set; }
        public virtual string ctReason { get; set; }
        public virtual int Score { get; set; }
    }

    public class ctxSystemErrors {
        /// <summary>
        /// The setter is private, so the list changes only through AddLotsOfErrors, AddError and
        /// ClearErrors.
        /// </summary>
        public virtual List<string> MyErrors { get; private set; }
        public virtual void AddLotsOfErrors(List<string> errs) {
            try {
                if(this.MyErrors == null) {
                    // When no list exists yet, the caller's own list is kept as the list, so later
                    // additions also appear in the caller's list. Passing null at this point
                    // leaves MyErrors null.
                    this.MyErrors = errs;
                } else {
                    foreach(string item in errs) {
                        this.MyErrors.Add(item);
                    }
                }
                
            } catch(Exception) {

                throw;
            }
        }
        public virtual void AddError(string oops) {
            try {
                // make sure exists
                if (this.MyErrors == null) {
                    this.MyErrors = new List<string>();
                }
                this.MyErrors.Add(oops);
            } catch(Exception) {

                throw;
            }
        }
        public virtual int ErrorCount() {
            // A null list, whether never created or cleared, counts as 0 errors.
            if (this.MyErrors == null) {
                return 0;
            }
            return this.MyErrors.Count;
        }
        public virtual void ClearErrors() {
            // Setting the list to null means anything reading MyErrors after a clear must handle
            // null; the next AddError creates a new list.
            this.MyErrors = null;
        }
    }
}
