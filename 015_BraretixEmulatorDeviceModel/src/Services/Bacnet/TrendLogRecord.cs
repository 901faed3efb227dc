/*
 * Holds one trend log entry for JSON output through Json.NET's opt-in mode, so only the members
 * marked JsonProperty are serialized. They are written in the order value, timeStamp, type,
 * statusFlags, sequenceNumber. The timestamp is written as epoch milliseconds and the status flags
 * as a boolean string, each through its own converter.
 */
using Braretix.Network.Data.Bacnet;
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using Braretix.Emulator.Device.Model.Converters;

namespace Braretix.Emulator.Device.Model.Services.Bacnet
{
    /// <summary>
    /// Trend log record
    /// </summary>
    [JsonObject(MemberSerialization.OptIn)]
    public class TrendLogRecord
    {
        /// <summary>
        /// Starts as an empty list, so a new record serializes with every status flag false.
        /// </summary>
        private List<StatusFlags> m_StatusFlags = new List<StatusFlags>();
        private uint m_SequenceNumber;
        private TrendLogRecordType m_RecordType;
        private System.DateTime m_TimeStamp;
        private float m_Value;

        /// <summary>
        /// Sequence number
        /// </summary>
        [JsonProperty("sequenceNumber", Order = 5)]
        public uint SequenceNumber { get => m_SequenceNumber; set => m_SequenceNumber = value; }

        /// <summary>
        /// Record type
        /// </summary>
        [JsonProperty("type", Order = 3)]
        public TrendLogRecordType RecordType { get => m_RecordType; set => m_RecordType = value; }

        /// <summary>
        /// Status flags
        /// </summary>
        [JsonProperty("statusFlags", Order = 4)]
        [JsonConverter(typeof(StatusFlagsConverter))]
        public List<StatusFlags> StatusFlags { get => m_StatusFlags; set => m_StatusFlags = value; }

        /// <summary>
        /// Timestamp
        /// </summary>
        [JsonProperty("timeStamp", Order = 2)]
        [JsonConverter(typeof(UnixDateTimeConverter))]
        public System.DateTime TimeStamp { get => m_TimeStamp; set => m_TimeStamp = value; }

        /// <summary>
        /// Value
        /// </summary>
        [JsonProperty("value", Order = 1)]
        public float Value { get => m_Value; set => m_Value = value; }
    }
}
