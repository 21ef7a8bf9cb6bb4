/*
 * Models a vehicle check as a tree. A CheckSheet holds CheckSection objects, and each section
 * holds CheckItem objects. CheckId is repeated at all three levels and SectionRef is repeated on
 * each item, and nothing here checks that these copies agree. VehChkConstants supplies the item
 * type strings and the progress enum used by CheckSheet.Progress. CheckAlert points back to one
 * item through CheckId and CheckItemId, while VehChkJrny has no link to the check tree.
 */
using System;
using System.Collections.Generic;
using ctxCore.Models;
namespace ctxCore.VehChk
{
    /// <summary>
    /// The type names are static get-only properties, not const fields, so they cannot be used as
    /// switch case labels. Compare them with == or string.Equals instead.
    /// </summary>
    public class VehChkConstants
    {
        public VehChkConstants() { }

        public static string RateCheckType { get; } = "Rate";
        public static string ConfirmCheckType { get; } = "Confirm";
        public static string ChoiceCheckType { get; } = "Choice";
        public static string TextCheckType { get; } = "Text";
        public static string FuelCheckType { get; } = "Fuel";

        /// <summary>
        /// Values step by 10, and a stored number maps back by cast, so 30 becomes Submitted. A
        /// cast of an unlisted number such as 15 does not fail and gives an unnamed value, so
        /// Enum.IsDefined is needed to reject it.
        /// </summary>
        public enum VehCheckProgress
        {
            NotStarted = 0,
            Started = 10,
            Finished = 20,
            Submitted = 30,
            Cancelled = 50
        }
    }

    public class VehChkJrny
    {
        public virtual string VehType { get; set; }
        public virtual string RegNo { get; set; }
        public virtual string DriverName { get; set; }
        public virtual DateTime Start { get; set; }
        public virtual DateTime Finish { get; set; }
        public virtual long DriverId { get; set; }
        public virtual string DriverPhones { get; set; }
        public virtual int Journeys { get; set; }
        public virtual int Seats { get; set; }
        public virtual int Wheelchairs { get; set; }
        /// <summary>
        /// used by CTS to store the Request URI, User and Project - so we know where the results are to go
        /// </summary>
        public string RequestPath { get; set; }
        public string UserName { get; set; } // Display Name


    }

    public class CheckSheet
    {
        public virtual string ProjectId { get; set; }
        public virtual string ProjectName { get; set; }
        public virtual string CheckType { get; set; }
        public virtual long DriverId { get; set; }
        public virtual string UserRef { get; set; }
        public virtual string DriverName { get; set; }
        public virtual string RegNo { get; set; }
        public virtual string CheckId { get; set; }
        public virtual DateTime CheckStart { get; set; }
        public virtual DateTime CheckFinish { get; set; }
        public virtual string CheckResult { get; set; }
        /// <summary>
        /// Starts null. Each section's SectionIndex is a separate field, and nothing keeps it equal
        /// to the section's position in this list.
        /// </summary>
        public virtual List<CheckSection> CheckSections { get; set; }
        /// <summary>
        /// Ignored by the api, used by GoCollect
        /// </summary>
        public virtual long ProvId { get; set; }
        public virtual string LocalRef { get; set; }
        public virtual VehChkConstants.VehCheckProgress Progress { get; set; }
        public virtual int Version { get; set; }

    }

    public class CheckSection
    {
        public virtual string CheckId { get; set; }
        public virtual int SectionIndex { get; set; }
        public virtual string SectionName { get; set; }
        public virtual string SectionDescription { get; set; }
        public virtual string SectionRef { get; set; }
        public virtual string SectionStatus { get; set; }
        public virtual List<CheckItem> CheckItems { get; set; }

    }

    /// <summary>
    /// Callers compare CheckItemType with the VehChkConstants strings. ChoiceItems and ChoiceOne to
    /// ChoiceFour are separate strings that are not derived from one another, and the four Choice
    /// properties are not virtual.
    /// </summary>
    public class CheckItem
    {
        public virtual string CheckItemId { get; set; }
        public virtual string CheckId { get; set; }
        public virtual string SectionRef { get; set; }
        public virtual int CheckItemIndex { get; set; }
        public virtual string CheckItemType { get; set; } // Rate, Confirm, Choice, Text, Fuel
        public virtual string CheckQuestion { get; set; }
        public virtual string CheckDescription { get; set; }
        public virtual string CheckResult { get; set; }
        public virtual string Comment { get; set; }
        public virtual bool Required { get; set; }
        public virtual DateTime CheckCompleted { get; set; }
        public virtual string ChoiceItems { get; set; }
        public string ChoiceOne { get; set; }
        public string ChoiceTwo { get; set; }
        public string ChoiceThree { get; set; }
        public string ChoiceFour { get; set; }
        public virtual string ImageURL { get; set; }
    }

    /// <summary>
    /// Copies the project, driver and vehicle fields instead of referring to a CheckSheet, so later
    /// changes to the sheet do not reach an alert that has already been built.
    /// </summary>
    public class CheckAlert
    {
        public virtual string ProjectId { get; set; }
        public virtual string ProjectName { get; set; }
        public virtual string CheckType { get; set; }
        public virtual long DriverId { get; set; }
        public virtual string UserRef { get; set; }
        public virtual string DriverName { get; set; }
        public virtual string QuestionText { get; set; }
        public virtual string RegNo { get; set; }
        public virtual string CheckId { get; set; }
        public virtual string ImageURL { get; set; }
        public virtual string ImageName { get; set; }
        public virtual long AlertId { get; set; }
        public virtual string CheckItemId { get; set; }
        public virtual string AlertType { get; set; }
        public virtual string Comment { get; set; }
        public virtual DateTime Submitted { get; set; }

    }



}
