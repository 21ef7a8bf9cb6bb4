using System;
using System.Drawing;
using System.Text.Json;
using System.Text.Json.Serialization;

namespace telriNex
{
    /// <summary>
    /// Converts Color to and from a JSON string holding the colour name, so settings stay readable
    /// text rather than ARGB objects.
    /// </summary>
    public class ColorNameDeserializeConverter : JsonConverter<Color>
    {
        /// <summary>
        /// Color.FromName never throws on an unknown name; it yields a colour with zero ARGB, so a
        /// misspelt name reads back as transparent black.
        /// </summary>
        public override Color Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
            => Color.FromName(reader.GetString());

        /// <summary>
        /// Writes the bare colour name rather than Color.ToString, which gives a form like "Color [Red]"
        /// that Read could not turn back into the same colour.
        /// </summary>
        public override void Write(Utf8JsonWriter writer, Color colorValue, JsonSerializerOptions options)
            => writer.WriteStringValue(colorValue.Name);
    }
}
