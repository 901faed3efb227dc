/*
 * Adapts the stack-based control engine to BACnet MS/TP devices, which use one-byte device type
 * parameters and stack pointers. A stack pointer of 255 escapes to a two-byte value, and a
 * six-byte program header is skipped. Priority writes to BACnet resources work as in the IP engine
 * but use 14 as the default priority slot. Every sunblind output index, whether written through a
 * priority, read or written as a resource value, passes through FilterIndex, which maps it into a
 * 3000-based block of ten slots per blind. Debug values are written as a payload with a vendor id,
 * service number 12 and a length header.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Collections.Generic;
using System.Reflection;
using Braretix.Shared.Tools;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.Configuration.MSTP.IO;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.MSTP;
using Braretix.Emulator.Device.FileSystem;
using Braretix.Network.Data.Bacnet;

namespace Braretix.Emulator.Device.ControlEngine.MSTP
{
    /// <summary>
    /// Provides methods to operate on <see cref="BacnetMstpControlEngine"/>.
    /// </summary>
    public class BacnetMstpControlEngine : StackBasedControlEngine, IBacnetControlEngine
    {
        #region IBacnetControlEngine members

        /// <summary>
        /// Priority 14 is used here, not the lowest slot 16, so commands written this way outrank
        /// writes at priorities 15 and 16.
        /// </summary>
        public int DefaultPriorityArrayWriteIndex
        {
            get
            {
                return 14;
            }
        }

        #endregion

        #region Properties

        /// <summary>
        ///     Returns the number of bytes that make up a memory device type parameter value. 
        /// </summary>
        public override int MemoryDeviceTypeParameterSize
        {
            get
            {
                return 1;
            }
        }
        public override int StackPointerSize
        {
            get
            {
                return 1;
            }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="BacnetMstpControlEngine"/> class.
        /// </summary>
        /// <param name="emulator">The device emulator.</param>
        public BacnetMstpControlEngine(DeviceEmulator emulator)
            : base(emulator)
        {

        }

        #endregion

        #region Methods

        protected override void ReadProgramHeader(Stream stream)
        {
            // The six header bytes are consumed and discarded so the base engine starts at the
            // program body; ReadByte returns -1 at end of stream, so a short stream does not throw
            // here.
            stream.ReadByte();
            stream.ReadByte();
            stream.ReadByte();
            stream.ReadByte();

            stream.ReadByte();
            stream.ReadByte();
        }

        protected override Single ReadResourceValue( Type resourceType, int index, int memoryElement )
        {
            index = FilterIndex( resourceType, index, memoryElement );
            return base.ReadResourceValue( resourceType, index, memoryElement );
        }

        public override float ReadMemoryElementValue(int memoryElementType, int index)
        {
            // An undefined element type has no enum field and falls back to the base engine.
            string name = Enum.GetName( typeof( BacnetMstpMemoryElement ), memoryElementType );
            // Checking the name first avoids calling GetField with null.
            if( name == null )
            {
                return base.ReadMemoryElementValue( memoryElementType, index );
            }
            MemberInfo info = typeof( BacnetMstpMemoryElement ).GetField( name );

            // The first group attribute containing the index wins; a match returns its default
            // without reading memory.
            foreach(DefaultValueOfGroupAttribute attribute in info.GetCustomAttributes(typeof(DefaultValueOfGroupAttribute), false))
            {
                if(attribute.ContainsIndex(index))
                {
                    return Convert.ToSingle(attribute.DefaultValue);
                }
            }

            // Only the first plain default is used, and it applies to every index once no group
            // matched.
            object[] attributes = info.GetCustomAttributes( typeof( DefaultValueAttribute ), false );

            if(attributes != null && attributes.Length > 0)
            {
                return Convert.ToSingle( ( (DefaultValueAttribute)attributes[0] ).Value );
            }

            return base.ReadMemoryElementValue(memoryElementType, index);
        }

        /// <summary>
        /// Writes the specified value in memory element type at given index.
        /// </summary>
        /// <param name="memoryElementType">The memory element type.</param>
        /// <param name="index">The index.</param>
        /// <param name="value">The value.</param>
        /// <param name="priority">The priority.</param>
        public virtual void WriteMemoryElementValue(int memoryElementType, int index, float value, int priority )
        {
            Type resourceType = GetResourceTypeForMemoryElementType(memoryElementType);
            if( priority != -1 && resourceType != null && typeof( IBacnetResource ).IsAssignableFrom( resourceType ) )
            {
                // Priorities outside 1..16 drop the write with no fallback to the base engine.
                if( 1 > priority || 16 < priority )
                {
                    return;
                }

                // Filter the index depending of type of resource.
                ResourceManager manager = Emulator.GetService<ResourceManager>();
                // The index is remapped before lookup, and the remapped value is also what
                // OnWritingProperty receives. For example, sunblind index 2 becomes 3020.
                index = FilterIndex( resourceType, index, memoryElementType );
                IBacnetResource resource = (IBacnetResource)manager.GetResource( resourceType, index );
                if( null == resource || !resource.InService )
                {
                    return; // Resource doesn't exist or not in service --> nothing to do.
                }

                // NaN becomes null, BACnet's way of relinquishing the command at this priority.
                object theValue = ( Single.IsNaN( value ) ? null : (object)value );

                if( !resource.OnWritingProperty( memoryElementType, index, theValue, priority ) )
                {
                    return;
                }

                resource.WriteProperty( PropertyIdentifier.PresentValue, -1, priority, theValue );
            }
            else
            {
                // On this path the index is passed on unmapped.
                base.WriteMemoryElementValue( memoryElementType, index, value );
            }
        }

        protected override void WriteResourceValue( Type resourceType, int index, int memoryElement, Single value )
        {
            index = FilterIndex( resourceType, index, memoryElement );

            base.WriteResourceValue( resourceType, index, memoryElement, value );
        }

        /// <summary>
        /// Only MstpSunblindOutputResource indices change; every other type is returned as is.
        /// Plain index 2 becomes 3000 + 2*10 = 3020, or 3021 for a rotation element. A packed index
        /// such as 131073 (2*65536 + 1) becomes 3020 + 1 = 3021.
        /// </summary>
        private int FilterIndex( Type resourceType, int index, int memoryElement )
        {
            if( typeof( MstpSunblindOutputResource ) == resourceType )
            {
                if( index < 65535 )
                {
                    // Each blind owns ten consecutive slots from 3000, with offset 0 used by
                    // default and offset 1 by rotation elements.
                    index = ( 3000 ) + ( index * 10 );

                    if( MstpSunblindOutputResource.IsRotationRelated( (BacnetMstpMemoryElement)memoryElement ) )
                    {
                        index = index + 1;
                    }
                }
                else
                {
                    // In the packed form the value divided by 65536 selects the blind and the
                    // remainder is the offset inside its block, so the rotation check is not
                    // applied here.
                    int old_index = (int)( index / 65536 );
                    int new_index = ( 3000 ) + ( old_index * 10 );

                    new_index += ( index % 65536 );
                    index = new_index;
                }
            }

            return index;
        }

        protected override void WriteDebugStream(SortedDictionary<int, float> values)
        {
            MemoryStream stream = new MemoryStream();
            // The header is a 16-bit vendor id, a 16-bit service number 12, then a 32-bit payload
            // length of 8 bytes per entry; for 3 entries that is 24.
            byte[] vendorIdBytes = BinaryConverter.GetBytes((short)VendorIdentifier.BraretixControls);
            byte[] serviceNumberBytes = BinaryConverter.GetBytes((short)12);
            byte[] lengthBytes = BinaryConverter.GetBytes(values.Count * 8);
            stream.Write(vendorIdBytes, 0, vendorIdBytes.Length);
            stream.Write(serviceNumberBytes, 0, serviceNumberBytes.Length);
            stream.Write(lengthBytes, 0, lengthBytes.Length);
            foreach (KeyValuePair<int, float> value in values)
            {
                // Keys are written big-endian, while values keep BinaryConverter's default byte
                // order; readers of the file must use the same layout.
                byte[] keyBytes = BinaryConverter.GetBytes(value.Key, Endianness.BigEndian);
                byte[] valueBytes = BinaryConverter.GetBytes(value.Value);
                stream.Write(keyBytes, 0, 4);
                stream.Write(valueBytes, 0, 4);
            }

            // Creating file in file system
            Emulator.GetService<FileSystemService>().WriteVirtualFile("bacnet/unconfirmed-private-transfers.bin", stream.ToArray());

            stream.Dispose();
        }

        /// <summary>
        /// Reads stack pointer parameter value from given stream.
        /// </summary>
        /// <param name="stream">The stream.</param>
        public override int ReadStackPointerParameterFromStream(Stream stream)
        {
            // A base value of 255 is an escape meaning the real value follows in two more bytes.
            int value = base.ReadStackPointerParameterFromStream(stream);

            if(value == 255)
            {
                byte[] array = new byte[2];
                stream.Read(array, 0, array.Length);
                // The two bytes are read as a signed 16-bit number in the engine's Endianness;
                // big-endian 01 2C gives 300, and values above 32767 come back negative.
                return BinaryConverter.ToInt16(array, Endianness);
            }

            return value;
        }


        #endregion
    }
}
