/*
 * Stores one object model as text, together with its id, type code and standard record fields.
 */
namespace ctxCore.Models
{
   public class ctxObjectModel
    {
        public long ModelId { get; set; }
        public int ModelType { get; set; }

        public string ObjectModel { get; set; } = string.Empty;

        public telriNexRecordFields StandardRecordFields { get; set; }

        }
}
