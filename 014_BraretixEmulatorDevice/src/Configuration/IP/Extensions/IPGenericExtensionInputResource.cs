/*
 * Provides the IP emulator's generic extension input resource, which builds one output resource
 * for each configuration node it is given. The input creates each output with a combined index
 * made from its own Index and the node's id attribute. Reading any memory element returns NaN and
 * writes are discarded, so the input holds no value. The output resource's UpdateConfiguration is
 * empty, so neither class takes anything from configuration.
 */
using System;
using System.Linq;
using System.Xml;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Emulator.Device.Configuration.IP.Extensions;
using Braretix.Shared.Xml;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.Configuration.IP.IO;

namespace Braretix.Emulator.Device.Configuration.IP.Extensions
{
  [MemoryElementSupport(IPMemoryElement.GenericExtension)]
  [IPResourceCharacteristics("GenericExtensionOutput")]
  [SupportedEmulator(typeof(IPDeviceEmulator))]
  public class IPGenericExtensionOutputResource : BaseGenericExtensionOutputResource
  {
    public IPGenericExtensionOutputResource(ResourceManager manager, XmlNode node, int index) : base(manager, node, index) { }

    protected override void UpdateConfiguration(System.Xml.Linq.XDocument document) { }
  }

  [MemoryElementSupport(IPMemoryElement.GenericExtensionInput)]
  [SupportedEmulator(typeof(IPDeviceEmulator))]
  [IPResourceCharacteristics("GenericExtension")]
  public class IPGenericExtensionInputResource : BaseGenericExtensionInputResource,
    IMemoryElementReadableResource, IMemoryElementWritableResource
  {
    public IPGenericExtensionInputResource(ResourceManager manager) : base(manager)
    {
    }

    protected override BaseGenericExtensionOutputResource CreateGenericExtensionOutputResource(XmlNode node)
    {
      // Puts the parent Index in the upper 16 bits and the node's id in the lower 16. For Index 3
      // and id 5 that is 3 << 16 = 196608, OR 5 = 196613, which keeps outputs of different
      // extensions apart while id fits in 16 bits.
      int genericOutputIndex = (int)((int)(this.Index) << 16 | Convert.ToInt32(XmlTools.GetAttributeValue("id", node)));
      return new IPGenericExtensionOutputResource(this.Manager, node, genericOutputIndex);
    }

    #region IMemoryElementReadableResource Implementation
    public float ReadMemoryElementValue(int memoryElementType)
    {
      // No element carries a value here, so every read yields NaN.
      return float.NaN;
    }
    #endregion

    #region IMemoryElementWritableResource Implementation

    public void WriteMemoryElementValue(int memoryElementType, float value)
    {
    }
    #endregion
  }
}
