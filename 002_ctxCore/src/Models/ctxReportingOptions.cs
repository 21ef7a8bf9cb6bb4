/*
 * Defines the report type codes and the output file formats, and builds display lists of their
 * names. Each list property builds a new List<string> from enum names on every read, so a caller
 * can change the returned list without affecting later reads. ctxReportTypeList and
 * ctxReportTypeList1 hold the same 21 names in different orders, and neither includes QuickReport,
 * ctxWrite, XtraReport, TodaysItemsReport, BuildInvoicesReport, Letters or
 * ReportFromGenealWorkspace.
 */
using System.Collections.Generic;

namespace ctxCore.Models
{
  public static  partial class ctxReportingOptions
    {
        /// <summary>
        /// Each member has an explicit number, so declaration order does not matter: Bookings is
        /// declared second but is 27, and Organisations (21) comes before 14 and 15. No member has
        /// 16 to 20, 23 to 26, 33 or 36 to 38, and ToString on such a number gives its digits, not
        /// a name.
        /// </summary>
        public enum ctxReportTypes
        {
            AllUsers = 0,
            Bookings = 27,
            Clients = 1,
            Drivers = 2,
            FinancePaymentDate = 3,
            FinanceTravelDate = 4,
            CompanyConfig = 5,
            CompanyEvents = 6,
            CompanyVehicles = 7,
            Companies = 8,
            ClientMonitoring = 9,
            PassengerJourneys = 10,
            CancelledJourneys = 11,
            LogIn = 12,
            LogOut = 13,
            Organisations = 21,
            OrganisationSlotMonitoring = 14,
            OrganisationDayMonitoring = 15,
            Passengers = 22,
            Patients = 28,
            PersonAttendants = 29,
            // Report kinds, the engine's numbering plus 30 so no stored value is shared.
            QuickReport = 30,
            /// <summary>
            /// ctxWrite and XtraReport follow QuickReport as 31 and 32; no member is numbered 33.
            /// </summary>
            ctxWrite = 31,
            XtraReport = 32,
            TodaysItemsReport = 34,
            BuildInvoicesReport = 35,
            Letters = 39,
            ReportFromGenealWorkspace = 40,

        };

        /// <summary>
        /// The order mostly follows the numbers but places Bookings second, so a position in this
        /// list is not the enum value.
        /// </summary>
        public static List<string> ctxReportTypeList
        {
            get
            {
                List<string> tmpSl;

                tmpSl = new List<string>();
                tmpSl.Add(ctxReportTypes.AllUsers.ToString());
                tmpSl.Add(ctxReportTypes.Bookings.ToString());
                tmpSl.Add(ctxReportTypes.Clients.ToString());
                tmpSl.Add(ctxReportTypes.Drivers.ToString());
                tmpSl.Add(ctxReportTypes.FinancePaymentDate.ToString());
                tmpSl.Add(ctxReportTypes.FinanceTravelDate.ToString());
                tmpSl.Add(ctxReportTypes.CompanyConfig.ToString());
                tmpSl.Add(ctxReportTypes.CompanyEvents.ToString());
                tmpSl.Add(ctxReportTypes.CompanyVehicles.ToString());
                tmpSl.Add(ctxReportTypes.Companies.ToString());
                tmpSl.Add(ctxReportTypes.ClientMonitoring.ToString());
                tmpSl.Add(ctxReportTypes.PassengerJourneys.ToString());
                tmpSl.Add(ctxReportTypes.CancelledJourneys.ToString());
                tmpSl.Add(ctxReportTypes.LogIn.ToString());
                tmpSl.Add(ctxReportTypes.LogOut.ToString());
                tmpSl.Add(ctxReportTypes.OrganisationDayMonitoring.ToString());
                tmpSl.Add(ctxReportTypes.OrganisationSlotMonitoring.ToString());
                tmpSl.Add(ctxReportTypes.Organisations.ToString());
                tmpSl.Add(ctxReportTypes.Passengers.ToString());
                tmpSl.Add(ctxReportTypes.Patients.ToString());
                tmpSl.Add(ctxReportTypes.PersonAttendants.ToString());
                
                return tmpSl;
            }
        }

            /// <summary>
            /// Holds the same 21 names as ctxReportTypeList, reordered with Bookings first and
            /// AllUsers last.
            /// </summary>
            public static List<string> ctxReportTypeList1
        {
            get
            {
                List<string> tmpSl;
                tmpSl = new List<string>();
                tmpSl.Add(ctxReportTypes.Bookings.ToString());
                tmpSl.Add(ctxReportTypes.Clients.ToString());
                tmpSl.Add(ctxReportTypes.Patients.ToString());
                tmpSl.Add(ctxReportTypes.Passengers.ToString());
                tmpSl.Add(ctxReportTypes.PersonAttendants.ToString());
                tmpSl.Add(ctxReportTypes.Drivers.ToString());
                tmpSl.Add(ctxReportTypes.Organisations.ToString());

                tmpSl.Add(ctxReportTypes.CompanyEvents.ToString());
                tmpSl.Add(ctxReportTypes.CompanyVehicles.ToString());
                tmpSl.Add(ctxReportTypes.CompanyConfig.ToString());
                tmpSl.Add(ctxReportTypes.Companies.ToString());
                tmpSl.Add(ctxReportTypes.ClientMonitoring.ToString());
                tmpSl.Add(ctxReportTypes.PassengerJourneys.ToString());
                tmpSl.Add(ctxReportTypes.CancelledJourneys.ToString());
                tmpSl.Add(ctxReportTypes.LogIn.ToString());
                tmpSl.Add(ctxReportTypes.LogOut.ToString());

                tmpSl.Add(ctxReportTypes.OrganisationDayMonitoring.ToString());
                tmpSl.Add(ctxReportTypes.OrganisationSlotMonitoring.ToString());
                tmpSl.Add(ctxReportTypes.FinancePaymentDate.ToString());
                tmpSl.Add(ctxReportTypes.FinanceTravelDate.ToString());
                tmpSl.Add(ctxReportTypes.AllUsers.ToString());
                return tmpSl;
            }
        }

        

        /// <summary>
        /// These members have no explicit numbers, so PDF is 0 and HTML is 4; inserting a member
        /// shifts every later value.
        /// </summary>
        public enum ctxReportFileFormat
        {
            PDF,
            Word,
            CSV,
            Excel,
            HTML
        }

        /// <summary>
        /// Lists the formats in a different order from the enum, starting with CSV and ending with
        /// PDF.
        /// </summary>
        public static List<string> ctxReportFormatList
        {
            get
            {
                List<string> tmpSl;

                tmpSl = new List<string>();
                tmpSl.Add(ctxReportFileFormat.CSV.ToString());
                tmpSl.Add(ctxReportFileFormat.Excel.ToString());
                tmpSl.Add(ctxReportFileFormat.HTML.ToString());
                tmpSl.Add(ctxReportFileFormat.Word.ToString());
                tmpSl.Add(ctxReportFileFormat.PDF.ToString());
                return tmpSl;
            }
        }
    }
}
