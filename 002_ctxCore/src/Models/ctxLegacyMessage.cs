namespace ctxCore.Models
{
    /// <summary>
    /// Carries a SQL command with its result type and table name; each string defaults to empty,
    /// never null.
    /// </summary>
    public class ctxLegacyMessage
    {
        /// <summary>
        /// Stores the SQL command
        /// </summary>
        public string SQLText { get; set; } = string.Empty;
        /// <summary>
        /// Data or Schema
        /// </summary>
        public string ResultType { get; set; } = string.Empty;
        /// <summary>
        /// returns the name of the table
        /// </summary>
        public string TBName { get; set; } = string.Empty;
    }
}
