/*
 * Adapts the stack-based control engine to IP devices, sending priority writes and defaults
 * through BACnet resources instead of plain memory. WriteMemoryElementValue sends a write that
 * carries a priority and targets a BACnet resource type to that resource's present value. Any
 * other write goes to the base engine. ReadMemoryElementValue first returns defaults declared by
 * attributes on IPMemoryElement fields, and only reads the base engine when none apply. Sunblind
 * output reads and writes shift the index before reaching the base, and debug values are packed,
 * compressed and stored as a virtual file.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Reflection;
using System.Collections.Generic;
using Braretix.Shared.Tools;
using Braretix.Emulator.Device.Bacnet;
using Braretix.Emulator.Device.Configuration;
using Braretix.Emulator.Device.Configuration.IP.IO;
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.FileSystem;

namespace Braretix.Emulator.Device.ControlEngine.IP
{
    /// <summary>
    /// Provides methods to operate on <see cref="IPControlEngine"/>.
    /// </summary>
    public class IPControlEngine : StackBasedControlEngine, IBacnetControlEngine
    {

        #region IBacnetControlEngine members

        /// <summary>
        /// BACnet priorities run from 1 (highest) to 16 (lowest), so 16 is the lowest slot of the
        /// priority array.
        /// </summary>
        public int DefaultPriorityArrayWriteIndex
        {
            get
            {
                return 16;
            }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="IPControlEngine"/> class.
        /// </summary>
        /// <param name="emulator">The device emulator.</param>
        public IPControlEngine(DeviceEmulator emulator)
            : base(emulator)
        {

        }

        #endregion

        #region Methods

        /// <summary>
        /// Writes the specified value in memory element type at given index.
        /// </summary>
        /// <param name="memoryElementType">The memory element type.</param>
        /// <param name="index">The index.</param>
        /// <param name="value">The value.</param>
        /// <param name="priority">The priority.</param>
        public virtual void WriteMemoryElementValue(int memoryElementType, int index, float value, int priority )
        {
            // A null type means the memory element is not backed by a resource, which sends the
            // write to the base engine below.
            Type resourceType = GetResourceTypeForMemoryElementType(memoryElementType);
            // A priority of -1 marks a write without priority, so it takes the plain memory path
            // even for BACnet resources.
            if( priority != -1 && resourceType != null && typeof( IBacnetResource ).IsAssignableFrom( resourceType ) )
            {
                // An out-of-range priority, such as 0 or 17, drops the write entirely; it does not
                // fall back to the base engine.
                if( 1 > priority || 16 < priority )
                {
                    return;
                }
                IBacnetResource resource = (IBacnetResource)Emulator.GetService<ResourceManager>().GetResource( resourceType, index );
                if( null == resource || !resource.InService )
                {
                    return; // Resource doesn't exist or not in service --> nothing to do.
                }

                // NaN becomes null, which in BACnet means relinquishing the command at this
                // priority rather than writing a number.
                object theValue = ( Single.IsNaN( value ) ? null : (object)value );

                // The resource can veto the write; false ends the call with nothing written.
                if( !resource.OnWritingProperty( memoryElementType, index, theValue, priority ) )
                {
                    return;
                }

                resource.WriteProperty( Braretix.Network.Data.Bacnet.PropertyIdentifier.PresentValue, -1, priority, theValue );
            }
            else
            {
                base.WriteMemoryElementValue( memoryElementType, index, value );
            }
        }

        /// <summary>
        /// Read the specified value in memory element type at given index.
        /// </summary>
        public override float ReadMemoryElementValue(int memoryElementType, int index)
        {
            object[] attributes = null;
            MemberInfo info = null;
            try
            {
                // Enum.GetName gives null for an undefined value, and GetField(null) throws
                // ArgumentNullException; that is caught and logged, and info stays null.
                info = typeof( IPMemoryElement ).GetField( Enum.GetName( typeof( IPMemoryElement ), memoryElementType ) );
            } catch( System.Exception ex ) { Console.WriteLine( $"Error: {ex.ToString()} with memoryElementType: {memoryElementType}" ); }

            attributes = ( info != null ) ?  info.GetCustomAttributes( typeof( DefaultValueOfGroupAttribute ), false ) : null ;

            if(attributes != null && attributes.Length > 0)
            {

                // The first group attribute whose index set contains the index wins, so
                // overlapping groups resolve in attribute order.
                foreach(DefaultValueOfGroupAttribute attribute in attributes)
                {
                    if(attribute.ContainsIndex(index))
                    {
                        return Convert.ToSingle(attribute.DefaultValue);
                    }
                }
            }
            attributes = null;

            try
            {
                info = typeof( IPMemoryElement ).GetField( Enum.GetName( typeof( IPMemoryElement ), memoryElementType ) );
            } catch( System.Exception ex ) { Console.WriteLine( $"Error: {ex.ToString()} with memoryElementType: {memoryElementType}" ); }

            // A plain DefaultValueAttribute applies to every index of the element, but only when
            // no group matched; only the first one found is used.
            attributes = ( info != null ) ? info.GetCustomAttributes( typeof( DefaultValueAttribute ), false ) : null;

            if(attributes != null && attributes.Length > 0)
            {
                return Convert.ToSingle( ( (DefaultValueAttribute)attributes[0] ).Value );
            }

            // Real memory is read only when the element has no applicable default attribute.
            return base.ReadMemoryElementValue(memoryElementType, index);
        }

        protected override void WriteDebugStream(SortedDictionary<int, float> values)
        {
            // Each entry becomes 8 bytes, a 4-byte key then a 4-byte float, in ascending key order
            // because the dictionary is sorted.
            MemoryStream stream = new MemoryStream();
            foreach (KeyValuePair<int, float> value in values)
            {
                byte[] keyBytes = BinaryConverter.GetBytes(value.Key);
                byte[] valueBytes = BinaryConverter.GetBytes(value.Value);
                stream.Write(keyBytes, 0, 4);
                stream.Write(valueBytes, 0, 4);
            }

            MemoryStream ms = new MemoryStream();
            // The raw pairs are compressed into ms under the entry name program1.debug; the
            // uncompressed stream is never stored.
            ZipCompressionTools.CompressStream( stream, ms, "program1.debug" );

            // Creating file in file system
            Emulator.GetService<FileSystemService>().WriteVirtualFile("bacnet/configuration/programs/program1.debug", ms.ToArray());

            // ToArray has already copied the bytes, so both streams can be disposed here.
            ms.Dispose();

            stream.Dispose();
        }

        protected override Single ReadResourceValue( Type resourceType, int index, int memoryElement )
        {
            // Translation elements are shifted by 10, so index 3 reads resource 13. Both checks
            // run independently, so an element matching both would be shifted by 30.
            if( resourceType == typeof( IPSunblindOutputResource ) && IPSunblindOutputResource.IsTranslationRelated( (IPMemoryElement)memoryElement ) )
            {
                index = index + 10;
            }

            if( resourceType == typeof( IPSunblindOutputResource ) && IPSunblindOutputResource.IsRotationRelated( (IPMemoryElement)memoryElement ) )
            {
                index = index + 20;
            }

            return base.ReadResourceValue( resourceType, index, memoryElement );
        }

        protected override void WriteResourceValue( Type resourceType, int index, int memoryElement, Single value )
        {
            // This must mirror the shift in ReadResourceValue so that reads and writes of the same
            // element address the same resource.
            if( resourceType == typeof( IPSunblindOutputResource ) && IPSunblindOutputResource.IsTranslationRelated( (IPMemoryElement)memoryElement ) )
            {
                index = index + 10;
            }

            if( resourceType == typeof( IPSunblindOutputResource ) && IPSunblindOutputResource.IsRotationRelated( (IPMemoryElement)memoryElement ) )
            {
                index = index + 20;
            }

            base.WriteResourceValue( resourceType, index, memoryElement, value );
        }

        #endregion
    }
}
