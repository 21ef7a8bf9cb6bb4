using System;
using System.Text.Json;

namespace ctxCore.Models
{
	/// <summary>
	/// Single Place to record the reporting Options available to the system
	/// </summary>
	public static partial class ctxReportingOptions
	{
		public enum ctxEngineReportTypes
		{
			/// <summary>
			/// Members take values from zero in declaration order, so inserting one shifts every
			/// later value.
			/// </summary>
			QuickReport, ctxWriteReport, ctXtraReport, RdlcReport, TodayReport, BuildInvoices, ApiReport,
			/// <summary>
			/// OtherReport is fixed at 10, which leaves 9 without a name.
			/// </summary>
			DashBoardReport, AutoAPIReport, OtherReport = 10
		};
	}
}
