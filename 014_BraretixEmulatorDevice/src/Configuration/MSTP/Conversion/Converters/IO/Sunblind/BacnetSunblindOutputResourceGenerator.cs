/*
 * Expands one sunblind output memory-map entry into two analog output resources, translation and
 * rotation. Both are built from the same data and index.
 */
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.Model.Services.FileSystem;
using Braretix.Network.Data.Bacnet;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion.Converters.IO.Sunblind
{
    [MemoryMapEntry("SunblindOutput")]
    public class BacnetSunblindOutputResourceGenerator : ResourceConverter
    {
        private BacnetSunblindOutputTranslationResourceConverter m_TranslationConverter;
        private BacnetSunblindOutputRotationResourceConverter m_RotationConverter;

        public BacnetSunblindOutputResourceGenerator(DeviceEmulator emulator, IFileSystemService fileService, byte[] data, int index)
            : base(emulator, fileService, data, index)
        {
            m_TranslationConverter = new BacnetSunblindOutputTranslationResourceConverter(emulator, fileService, data, index);
            m_RotationConverter = new BacnetSunblindOutputRotationResourceConverter(emulator, fileService, data, index);
        }

        public override void WriteResource()
        {
            // Translation is written before rotation. Both go under lightsunblind, with instance
            // numbers one apart.
            m_TranslationConverter.WriteResource();
            m_RotationConverter.WriteResource();
        }
    }
}
