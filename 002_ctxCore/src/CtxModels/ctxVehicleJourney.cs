/*
 * Carries one vehicle trip as a flat record: vehicle, driver and PA details, start and finish
 * times, seat and wheelchair counts, status, progress and linked provider, journey and request
 * ids. Nullable checks are off, so unset strings are null.
 */
#nullable disable
using System;
namespace ctxCore.CtxModels
{
	/// <summary>
	/// A single Trip Item in the Journey Construct or Formal Trail
	/// </summary>
	public class ctxVehicleJourney
	{
		public virtual string UserName { get; set; }
		public virtual string RegNo { get; set; }
		public virtual long VehNo { get; set; }
		public virtual string DiaryDescription { get; set; }
		/// <summary>
		/// No check ties Finish to Start here; both stay DateTime.MinValue until set.
		/// </summary>
		public virtual DateTime Start { get; set; }
		public virtual DateTime Finish { get; set; }
		public virtual long DriverId { get; set; }
		public virtual string DriverPhones { get; set; }
		public virtual string DriverName { get; set; }
		public virtual long PAId { get; set; }
		public virtual string PAPhones { get; set; }
		public virtual string PAName { get; set; }
		public virtual int Journeys { get; set; }
		public virtual int Seats { get; set; }
		public virtual int Wheelchairs { get; set; }
		public virtual string RequestPath { get; set; }
		public virtual int Progress { get; set; }
		public virtual int ctStatus { get; set; }
		public virtual string ctReason { get; set; }
		public virtual string DisplayText { get; set; }
		public virtual DateTime LastEdit { get; set; }
		public string ctStaff { get; set; }
		public virtual long ProvId { get; set; }
		public virtual long JourneyId { get; set; }
		public virtual long RequestId { get; set; }

		public ctxVehicleJourney()
		{
		}
	}
}
