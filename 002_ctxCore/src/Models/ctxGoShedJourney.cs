/*
 * Holds one journey record as plain data: reference and numeric ids, the user, start and finish
 * times, two named places each with an address and a latitude/longitude pair, seat and wheelchair
 * counts, progress and status codes, and two regions of extra fields. Every property is a virtual
 * auto-property with no logic, so nothing here validates or derives a value.
 */
using System;

namespace ctxCore.Models
{
   public class ctxGoShedJourney
    {
        public virtual string GoRef { get; set; }
        public virtual long ProvId { get; set; }
        public virtual long JourneyId { get; set; }
        public virtual long RequestId { get; set; }

        public virtual long UserId { get; set; }

        public virtual long AccessId { get; set; }
        public virtual int UserType { get; set; }
        public virtual string UserName { get; set; }
        public virtual DateTime Start { get; set; }
        public virtual DateTime Finish { get; set; }
        public virtual string PuName { get; set; }
        public virtual string PuAddress { get; set; }
        /// <summary>
        /// Coordinates are double here while ctxPoint keeps float, so copying them into a ctxPoint
        /// narrows their precision.
        /// </summary>
        public virtual double PuLatitude { get; set; }
        public virtual double PuLongitude { get; set; }
        public virtual string DoName { get; set; }
        public virtual string DoAddress { get; set; }
        public virtual double DoLatitude { get; set; }
        public virtual double DoLongitude { get; set; }
        public virtual int Seats { get; set; }
        public virtual int Wheelchairs { get; set; }
        public virtual int Progress { get; set; }
        public virtual string JourneyNotes { get; set; }
        public virtual string ProjectId { get; set; }
        public virtual int CtStatus { get; set; }


        #region FieldsToReadCSV
        /// <summary>
        /// Nothing here ties these ids and type codes to the names and coordinates above; each one
        /// is set on its own.
        /// </summary>
        public virtual long PuId { get; set; }
        public virtual long DoId { get; set; }
        public virtual int PuType { get; set; }
        public virtual int DoType { get; set; }
        #endregion FieldsToReadCSV

        #region IntegrationFields
        /// <summary>
        /// An unset DateTime member reads as DateTime.MinValue.
        /// </summary>
        public virtual DateTime Downloaded { get; set; }
        public virtual long RunId { get; set; }
        public virtual Boolean IsSlot { get; set; }
        public virtual string RunName { get; set; }
        public virtual string RateName { get; set; }
        public virtual double Fare { get; set; }
        public virtual long RunProvId { get; set; }
        public virtual string MyTheme { get; set; }
        public virtual string ThemedProgress { get; set; }
        public virtual string AccessNotes { get; set; }
        public virtual string CancelReason { get; set; }
        #endregion IntegrationFields
    }
}
