/*
 * EF entity for one BACnet object identifier (object type and instance) with a database-generated
 * Id that trend log records reference; ToString shows the identifier, then "#" and that Id.
 */
using Braretix.Network.Data.Bacnet;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Braretix.Emulator.Device.DatabaseService.OID
{
    [Table( "BacnetObjectIdentifiers" )]
    public class BacnetObjectIdentifierEntity
    {
        [Key]
        [DatabaseGenerated( DatabaseGeneratedOption.Identity )]
        public int Id { get; set; }

        public ObjectType ObjectType { get; set; }
        public int InstanceId { get; set; }

        public BacnetObjectIdentifierEntity()
        {
        }

        public override string ToString()
        {
            return string.Format( "{0} #{1}", new ObjectIdentifier( ObjectType, InstanceId ).ToString(), Id );
        }
    }
}
