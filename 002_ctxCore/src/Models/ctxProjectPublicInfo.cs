/*
 * Holds the public-facing contact and booking settings of one project. All strings start empty,
 * and when not set the book-ahead counts default to 1 for PassBookAheadDays and 3 for
 * OrgBookAheadDays.
 */
namespace ctxCore.Models
{
    public class ctxProjectPublicInfo
    {
        public virtual string ProjectId { get; set; } = "";
        public virtual string PublicName { get; set; } = "";
        public virtual string PublicPassPhone { get; set; } = "";
        public virtual string PublicPassEmail { get; set; } = "";
        public virtual string PublicWeb { get; set; } = "";
        public virtual string PublicAddress { get; set; } = "";
        public virtual string ProjectLogoPath { get; set; } = "";
        public virtual string OrgBookingInfo { get; set; } = "";
        public virtual string PassBookingInfo { get; set; } = "";
        public virtual int PassBookAheadDays { get; set; } = 1;
        public virtual int OrgBookAheadDays { get; set; } = 3;
        public virtual string PublicOrgPhone { get; set; } = "";
        public virtual string PublicOrgEmail { get; set; } = "";
        /// <summary>
        /// Service days are free-form strings; nothing here parses or checks their format.
        /// </summary>
        public virtual string PassServiceDays { get; set; } = "";
        public virtual string OrgServiceDays { get; set; } = "";
    }
}
