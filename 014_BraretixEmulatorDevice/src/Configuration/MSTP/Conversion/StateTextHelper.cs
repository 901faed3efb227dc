/*
 * Decodes the StateText memory block into a table of enumeration records followed by fixed-width
 * 16-byte texts. The template's maximum quantity of StateTextEnumerations sizes the record table
 * and sets where the text area begins. ResourceConversionMediator builds a new instance after each
 * StateText write and hands it to converters that support state text.
 */
using Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters;
using Braretix.Gpl.Model.Platforms.Common.DeviceTemplates;
using Braretix.Shared.Tools;
using System.Collections.Generic;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion
{
    public class StateTextHelper
    {
        public List<StateTextEnumeration> StateTextEnumerationList { get; private set; } = new List<StateTextEnumeration>();
        public List<string> StateTextList { get; private set; } = new List<string>();


        public StateTextHelper(byte[] data, DeviceTemplate template)
        {
            // Each record is 5 bytes: a big-endian 16-bit id, a big-endian 16-bit start index and
            // one length byte. With a maximum of 16, the table spans bytes 0 to 79.
            for (int i = 0; i < template.GetComponentMaximumQuantity("StateTextEnumerations") * 5; i += 5)
            {
                StateTextEnumerationList.Add(new StateTextEnumeration()
                {
                    EnumId = BinaryConverter.ToInt16(data, i, Endianness.BigEndian),
                    StartIndex = BinaryConverter.ToInt16(data, i + 2, Endianness.BigEndian),
                    Length = data[i + 4],
                });
            }
            // Texts start right after the record table, and the loop stops once the offset reaches
            // 16 times the maximum. With a maximum of 16, it reads 11 texts at offsets 80, 96 and
            // so on up to 240.
            for (int i = template.GetComponentMaximumQuantity("StateTextEnumerations") * 5; i < template.GetComponentMaximumQuantity("StateTextEnumerations") * 16; i += 16)
            {
                StateTextList.Add(Converters.ResourceConfigurationConverter.GetCleanText(data, i, 16));
            }
        }
    }

    public class StateTextEnumeration
    {
        public int EnumId { get; set; }

        public int StartIndex { get; set; }

        public int Length { get; set; }
    }
}
