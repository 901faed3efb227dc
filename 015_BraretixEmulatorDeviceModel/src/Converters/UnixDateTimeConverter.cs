/*
 * Converts between a DateTime and a JSON integer counting milliseconds since 1970-01-01 UTC. When
 * reading, counts beyond what DateTime can hold are clamped to DateTime.MinValue or
 * DateTime.MaxValue instead of failing. When writing, the value's offset is taken into account,
 * and sub-millisecond ticks are dropped.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Braretix.Emulator.Device.Model.Converters
{
    /// <summary>
    /// Unix date time converter
    /// </summary>
    public class UnixDateTimeConverter : JsonConverter
    {
        private static readonly DateTime UnixOriginDate = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
        /// <summary>
        /// The lower bound is negative, and is the millisecond count of DateTime.MinValue relative
        /// to the epoch. The next line gives the upper bound.
        /// </summary>
        private static readonly double MinSupportedMilliseconds = -(UnixOriginDate - DateTime.MinValue).TotalMilliseconds;
        private static readonly double MaxSupportedMilliseconds = (DateTime.MaxValue - UnixOriginDate).TotalMilliseconds;

        /// <inheritdoc />
        public override bool CanRead => true;

        /// <inheritdoc />
        public override bool CanWrite => true;

        /// <inheritdoc />
        public override bool CanConvert(Type objectType)
        {
            return objectType == typeof(List<DateTime>);
        }

        /// <inheritdoc />
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            if (reader.TokenType != JsonToken.Integer)
            {
                string message = string.Format("Expecting long value but found {0}. Path {1}", reader.TokenType, reader.Path);
                IJsonLineInfo lineInfo = reader as IJsonLineInfo;
                if (lineInfo != null)
                {
                    message += string.Format(", line {0}, position {1}", lineInfo.LineNumber, lineInfo.LinePosition);
                }
                throw new JsonSerializationException(message);
            }

            long timeStampInMilliseconds = Convert.ToInt64(reader.Value);
            // Out-of-range counts are clamped here because AddMilliseconds would throw for them.
            if(timeStampInMilliseconds < MinSupportedMilliseconds)
            {
                return DateTime.MinValue;
            }

            if(timeStampInMilliseconds > MaxSupportedMilliseconds)
            {
                return DateTime.MaxValue;
            }

            // The result always has DateTimeKind.Utc; for example, 1000 gives 1970-01-01 00:00:01
            // UTC.
            return UnixOriginDate.AddMilliseconds(timeStampInMilliseconds);
        }

        /// <inheritdoc />
        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            DateTime dateTime = Convert.ToDateTime(value);
            // A Utc-kind value keeps a zero offset, while Local and Unspecified values take the
            // machine's local offset, so the subtraction compares true UTC instants.
            var sinceEpoch = new DateTimeOffset(dateTime) - UnixOriginDate; //Includes offset without changing the date time
            // Integer division truncates toward zero: 10,005,000 ticks become 1000 milliseconds.
            writer.WriteValue(sinceEpoch.Ticks/TimeSpan.TicksPerMillisecond);
        }
    }
}
