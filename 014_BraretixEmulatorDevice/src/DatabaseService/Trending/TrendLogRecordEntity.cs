/*
 * Maps between an in-memory TrendLogRecord and its stored row: the constructor copies a record and
 * links it to its identifier entity, and ToTrendLogRecord rebuilds a record from a loaded row.
 */
using Braretix.Emulator.Device.DatabaseService.OID;
using Braretix.Emulator.Device.Model.Services.Bacnet;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;

namespace Braretix.Emulator.Device.DatabaseService.Trending
{
    [Table( "TrendLogRecords" )]
    public class TrendLogRecordEntity
    {
        [Key]
        [DatabaseGenerated( DatabaseGeneratedOption.Identity )]
        public long TrendLogId { get; set; }

        [Required]
        public BacnetObjectIdentifierEntity BacnetObjectIdentifier { get; set; }

        public Network.Data.Bacnet.TrendLogRecordType RecordType { get; set; }
        public List<StatusFlagsEntity> StatusFlags { get; set; }
        public DateTime TimeStamp { get; set; }
        public float? Value { get; set; }

        public TrendLogRecordEntity()
        {
        }

        /// <summary>
        /// Status flag entities are created without a TrendLogId; EF fills it in from the parent
        /// record when the graph is saved.
        /// </summary>
        public TrendLogRecordEntity( TrendLogRecord record, BacnetObjectIdentifierEntity bacnetOID )
        {
            RecordType = record.RecordType;
            BacnetObjectIdentifier = bacnetOID;
            TimeStamp = record.TimeStamp;
            Value = record.Value;
            StatusFlags = record.StatusFlags.Select( sf => new StatusFlagsEntity ()
            {
                StatusFlags = sf
            }).ToList();
        }

        /// <summary>
        /// StatusFlags must have been loaded, because the context has proxies off and Select throws
        /// on a null list. A stored null Value comes back as float.NaN, and the generated id
        /// becomes the sequence number.
        /// </summary>
        public TrendLogRecord ToTrendLogRecord()
        {
            return new TrendLogRecord()
            {
                SequenceNumber = ( uint )TrendLogId,
                RecordType = RecordType,
                StatusFlags = StatusFlags.Select( sf => sf.StatusFlags ).ToList(),
                TimeStamp = TimeStamp,
                Value = Value ?? float.NaN
            };
        }
    }
}
