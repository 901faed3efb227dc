/*
 * One status flag of one trend log record; TrendLogId and the flag form a composite key, so a
 * record holds each flag value at most once.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Braretix.Emulator.Device.DatabaseService.Trending
{
    [Table( "TrendLogRecordStatusFlags" )]
    public class StatusFlagsEntity
    {
        [Key]
        [Column( Order = 0 )]
        public long TrendLogId { get; set; }

        [Key]
        [Column( Order = 1 )]
        public Network.Data.Bacnet.StatusFlags StatusFlags { get; set; }

        public StatusFlagsEntity()
        {
        }
    }
}
