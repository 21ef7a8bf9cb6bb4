/*
 * Holds one record of QuickBooks connection data: project tokens, realm, last code, status and
 * audit fields. With nullable checks off, unset strings are null and unset dates are
 * DateTime.MinValue.
 */
#nullable disable
using System;

namespace ctxCore.CtxModels
{
	/// <summary>
	/// Object representing the QuickBook Settings
	/// </summary>
	public class QuickBooksSettings
	{
		public virtual string ProjectToken { get; set; }
		public virtual string ProjectRefreshToken { get; set; }
		public virtual string ProjectRealm { get; set; }
		public virtual string LastCode { get; set; }
		public virtual int ctStatus { get; set; }
		public virtual DateTime LastEdit { get; set; }
		public virtual DateTime DateCreated { get; set; }
		public virtual string CtId { get; set; }
		public virtual string ctStaff { get; set; }
	}
}
