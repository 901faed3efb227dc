/*
 * Converts between a list of status flags and one JSON string of comma-separated booleans. When
 * reading, position i in the string becomes the enum value whose number is i. When writing, the
 * converter walks the enum values in the order given by Helper.GetEnumOrderedValues and writes
 * true or false for each, depending on whether the list contains that value. The result is a
 * fixed-length string in which the list's own order and any duplicates are lost.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Braretix.Network.Data.Bacnet;
using Newtonsoft.Json;

namespace Braretix.Emulator.Device.Model.Converters
{
    /// <summary>
    /// This class is allowing to convert a <see cref="List{T}"/> of <see cref="StatusFlags"/> into a JSON string
    /// of comma-separated booleans, one per status flag in enumeration order, such as 
    /// <code>
    /// "true,false,true,false"
    /// </code>
    /// </summary>
    public class StatusFlagsConverter : JsonConverter
    {
        /// <inheritdoc />
        public override bool CanRead => true;

        /// <inheritdoc />
        public override bool CanWrite => true;

        /// <inheritdoc />
        public override bool CanConvert(Type objectType)
        {
            return objectType == typeof(List<StatusFlags>);
        }

        /// <inheritdoc />
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            // Any token other than a string is rejected. The message includes the JSON path, plus
            // the line and position when the reader can supply them.
            if (reader.TokenType != JsonToken.String)
            {
                string message = string.Format("Unexpected token parsing date. Expected String, got {0}. Path {1}", reader.TokenType, reader.Path);
                IJsonLineInfo lineInfo = reader as IJsonLineInfo;
                if (lineInfo != null)
                {
                    message += string.Format(", line {0}, position {1}", lineInfo.LineNumber, lineInfo.LinePosition);
                }

                throw new JsonSerializationException(message);
            }
            List<StatusFlags> listOfStatusFlags = new List<StatusFlags>();
            var stringOfStatusFlags = reader.Value.ToString();
            // A null or empty string yields an empty list, meaning no flags are set.
            if (!string.IsNullOrEmpty(stringOfStatusFlags))
            {
                // Empty entries are dropped, so later positions shift left: "true,,true" is read
                // as positions 0 and 1.
                var arrayOfStatusFlags = stringOfStatusFlags.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                for (int i = 0; i < arrayOfStatusFlags.Length; i++)
                {
                    // Matching is case-insensitive and ignores surrounding spaces. Any text other
                    // than "true" counts as false, so "false, TRUE ,x" yields only the value
                    // numbered 1.
                    if (arrayOfStatusFlags[i].ToLower().Trim() == "true")
                    {
                        object statusFlag = Enum.ToObject(typeof(StatusFlags), i);
                        listOfStatusFlags.Add((StatusFlags)statusFlag);
                    }
                }
            }
            return listOfStatusFlags;
        }

        /// <inheritdoc />
        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            var listOfStatusFlags = value as List<StatusFlags>;
            // A null value, or a value that is not a List<StatusFlags>, throws rather than writing
            // anything.
            if (listOfStatusFlags == null)
            {
                throw new JsonSerializationException("Value is not a list of status flags");
            }
            var orderedEnumValues = Helper.Instance.GetEnumOrderedValues<StatusFlags>();
            // If the enum had four values and the list held only the third, the output would be
            // "false,false,true,false".
            var flagsString = string.Join(",", orderedEnumValues.Select(sf => listOfStatusFlags.Contains(sf).ToString().ToLowerInvariant()));
            writer.WriteValue(flagsString);
        }
    }
}
