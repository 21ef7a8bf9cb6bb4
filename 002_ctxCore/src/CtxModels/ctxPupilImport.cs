/*
 * Defines two plain data holders for a pupil import. PupilImportItem carries one imported row with
 * pupil, address, school, carer, contact, bank and evidence-link fields. PupilMatchItem describes
 * one existing pupil that the row may correspond to, and the row lists its candidates through
 * PossibleMatches. Nothing here fills, compares or validates the data; every property is a virtual
 * auto-property that callers set directly.
 */
using System;
using System.Collections.Generic;

namespace ctxCore.CtxModels
{
	/// <summary>
	/// Object representing a single Pupil Import entry
	/// </summary>
	public class PupilImportItem
	{
		/// <summary>
		/// Text properties start as string.Empty, so an unset field reads as empty rather than null
		/// and can be compared or trimmed without a null check.
		/// </summary>
		public virtual string Batch { get; set; } = string.Empty;
		/// <summary>
		/// Two coordinate pairs are kept side by side, latitude/longitude and easting/northing;
		/// nothing in this class converts one into the other or keeps them in step, so each must be
		/// set on its own.
		/// </summary>
		public virtual double Latitude { get; set; }
		public virtual double Longitude { get; set; }
		public virtual double Easting { get; set; }
		public virtual double Northing { get; set; }
		public virtual long SchoolId { get; set; }
		public virtual string CtId { get; set; } = string.Empty;
		public virtual string Forename { get; set; } = string.Empty;
		public virtual string Surname { get; set; } = string.Empty;
		public virtual string Telephone { get; set; } = string.Empty;
		public virtual string Email { get; set; } = string.Empty;
		public virtual string Mobile { get; set; } = string.Empty;
		public virtual string Gender { get; set; } = string.Empty;
		/// <summary>
		/// DateTime.MinValue is also the default for DateTime, so this initializer changes nothing
		/// at runtime, and a caller cannot tell an unset date from one truly holding that value.
		/// </summary>
		public virtual DateTime DateOfBirth { get; set; } = DateTime.MinValue;
		public virtual string UPRN { get; set; } = string.Empty;
		public virtual string AddressPrefix { get; set; } = string.Empty;
		public virtual string HouseName { get; set; } = string.Empty;
		public virtual string HouseNumber { get; set; } = string.Empty;
		public virtual string Street { get; set; } = string.Empty;
		public virtual string District { get; set; } = string.Empty;
		public virtual string Town { get; set; } = string.Empty;
		public virtual string County { get; set; } = string.Empty;
		public virtual string Postcode { get; set; } = string.Empty;
		public virtual string DisplayAddress { get; set; } = string.Empty;
		public virtual string SchoolRef { get; set; } = string.Empty;
		public virtual DateTime SchoolStart { get; set; } = DateTime.MinValue;
		public virtual DateTime SchoolFinish { get; set; } = DateTime.MinValue;
		public virtual string PupilRef { get; set; } = string.Empty;
		public virtual double Distance { get; set; }
		public virtual string InCatchment { get; set; } = string.Empty;
		public virtual string Eligibility { get; set; } = string.Empty;
		public virtual string TransportStatus { get; set; } = string.Empty;
		public virtual string PhotoReference { get; set; } = string.Empty;
		public virtual string RequestType { get; set; } = string.Empty;
		public virtual string AccessNotes { get; set; } = string.Empty;
		public virtual string CarerForename { get; set; } = string.Empty;
		public virtual string CarerSurname { get; set; } = string.Empty;
		public virtual string CarerTelephone { get; set; } = string.Empty;
		public virtual string CarerEmail { get; set; } = string.Empty;
		public virtual string CarerMobile { get; set; } = string.Empty;
		public virtual string CarerUPRN { get; set; } = string.Empty;
		public virtual string ContactForename { get; set; } = string.Empty;
		public virtual string ContactSurname { get; set; } = string.Empty;
		public virtual string ContactTelephone { get; set; } = string.Empty;
		public virtual string ContactEmail { get; set; } = string.Empty;
		public virtual string ContactMobile { get; set; } = string.Empty;
		public virtual string ContactUPRN { get; set; } = string.Empty;
		public virtual string BankName { get; set; } = string.Empty;
		public virtual string AccountName { get; set; } = string.Empty;
		/// <summary>
		/// Sort code and account number are held as text, so leading zeros are kept.
		/// </summary>
		public virtual string SortCode { get; set; } = string.Empty;
		public virtual string AccountNumber { get; set; } = string.Empty;
		public virtual string Reference { get; set; } = string.Empty;
		/// <summary>
		/// Both ids are 0 until set; this class does not itself tie MatchedId to an entry in
		/// PossibleMatches.
		/// </summary>
		public virtual long MatchedId { get; set; }
		public virtual long ImportedId { get; set; }
		/// <summary>
		/// Unlike the text properties this list has no initializer and stays null until assigned,
		/// so code reading it must check for null before enumerating.
		/// </summary>
		public virtual List<PupilMatchItem> PossibleMatches { get; set; }
		public virtual string FormReference { get; set; } = string.Empty;
		public virtual string SourceFormURL { get; set; } = string.Empty;
		public virtual string ReligiousEvidenceURL { get; set; } = string.Empty;
		public virtual string MedicalEvenidenceURL { get; set; } = string.Empty;
		public virtual bool Checked { get; set; }

		/// <summary>
		/// Property initializers run before this empty constructor body, so a new item already has
		/// every string set to empty.
		/// </summary>
		public PupilImportItem()
		{

		}


	}

	/// <summary>
	/// Object representing a (possible) match to a pupil item
	/// </summary>
	public class PupilMatchItem
	{
		/// <summary>
		/// Holds the pupil fields of one candidate with the same empty-string and MinValue defaults
		/// as PupilImportItem; PupilId is 0 until set.
		/// </summary>
		public virtual long PupilId { get; set; }
		public virtual string PupilForename { get; set; } = string.Empty;
		public virtual string PupilSurname { get; set; } = string.Empty;
		public virtual string PupilRef { get; set; } = string.Empty;
		public virtual string PupilGender { get; set; } = string.Empty;
		public virtual DateTime PupilDob { get; set; } = DateTime.MinValue;
		public virtual string DisplayAddress { get; set; } = string.Empty;
		public virtual string CurrentSchool { get; set; } = string.Empty;
	}
}
