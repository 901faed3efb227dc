/*
 * Defines the IP emulator's BACnet input resources: a communication-sensor input and the abstract
 * base that the IP input types derive from. The base reads the shared BACnet settings from the
 * Configuration element in UpdateConfiguration. After base evaluation, it keeps change-of-state
 * count and elapsed active time up to date for binary signals. It also releases its token source
 * when the resource is deleted. The sensor input maps its own memory elements onto the base's
 * hardware-input elements. For some reads it returns fixed BACnet constants instead.
 */
using System;
using System.Xml.Linq;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Network.Data.Bacnet;
using NLog;
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Shared.Properties;
using Braretix.Emulator.Device.Configuration.IP.Extensions;
using Braretix.Emulator.Device.Configuration.Common.Extensions;
using System.Threading;

namespace Braretix.Emulator.Device.Configuration.IP.IO
{
  /// <summary>
  /// Represents a SensorInput resource
  /// </summary>
  [MemoryElementSupport(IPMemoryElement.SensorInput, IPMemoryElement.SensorInputFlag, IPMemoryElement.SensorInputEventState, IPMemoryElement.SensorInputReliability, IPMemoryElement.SensorInputUpdateReceived, IPMemoryElement.SensorInputAlarmInhibit)]
  [SupportedEmulator(typeof(IPDeviceEmulator))]
  [IPResourceCharacteristics("ComSensorInput")]
  public class IPComSensorInputResource : IPInputResource
  {
    /// <summary>
    /// Tells the base class that SensorInput is this resource's own value element.
    /// </summary>
    protected override int MemoryElementResourceValue { get { return (int)IPMemoryElement.SensorInput; } }

    public IPComSensorInputResource(ResourceManager manager) : base(manager)
    {
    }

    public override float ReadMemoryElementValue(int memoryElementType)
    {
      // There is no SensorInputAlarmInhibit case, so reading it falls through to NaN, just like
      // any unlisted element.
      switch ((IPMemoryElement)memoryElementType)
      {
        case IPMemoryElement.SensorInput:
          if (AsBinaryInput != null)
          {
            // For a binary input this read always reports Inactive, whatever value was written.
            // For any other object type it breaks out and returns NaN.
            return (float)BinaryPV.Inactive;
          }
          break;
        case IPMemoryElement.SensorInputEventState:
          // Event state and reliability are fixed constants here and are never read from the base
          // resource.
          return (float)Network.Data.Bacnet.EventState.OffNormal;
        case IPMemoryElement.SensorInputFlag:
          // Flag and update-received reads are passed through to the matching hardware-input
          // elements of the base.
          return base.ReadMemoryElementValue((int)IPMemoryElement.HardwareInputFlag);
        case IPMemoryElement.SensorInputReliability:
          return (float)Network.Data.Bacnet.Reliability.CommunicationFailure;
        case IPMemoryElement.SensorInputUpdateReceived:
          return base.ReadMemoryElementValue((int)IPMemoryElement.UpdateReceived);
        default:
          break;
      }
      return float.NaN;
    }

    public override void WriteMemoryElementValue(int memoryElementType, float value)
    {
      // SensorInputEventState has no write case, so writing it reaches the default and throws.
      // Each case that is listed is renamed to the base's hardware-input element.
      switch ((IPMemoryElement)memoryElementType)
      {
        case IPMemoryElement.SensorInput:
          base.WriteMemoryElementValue((int)IPMemoryElement.HardwareInput, value);
          break;
        case IPMemoryElement.SensorInputFlag:
          base.WriteMemoryElementValue((int)IPMemoryElement.HardwareInputFlag, value);
          break;
        case IPMemoryElement.SensorInputReliability:
          base.WriteMemoryElementValue((int)IPMemoryElement.HardwareInputReliability, value);
          break;
        case IPMemoryElement.SensorInputUpdateReceived:
          base.WriteMemoryElementValue((int)IPMemoryElement.UpdateReceived, value);
          break;
        case IPMemoryElement.SensorInputAlarmInhibit:
          // A value of 0 clears alarm inhibit and any nonzero value sets it.
          IPExtensions.SetAlarmInhibitInput(this, Convert.ToBoolean(value));
          break;
        default:
          // An element outside the handled ones is rejected rather than ignored, so a wrong
          // binding shows up at once.
          throw new NotSupportedException(string.Format("{0}::WriteMemoryElementValue::default::the MemoryElement {1} not supported.", GetType().Name, memoryElementType));
      }
    }
  }

  /// <summary>
  /// Represents a IPInputResource resource
  /// </summary>
  public abstract class IPInputResource : BaseBacnetInputResource, IBinaryBacnetStandardResource, ISupportAlarmInhibit, IResourceConfigureSecondChance, ITrendable
  {
    /// <summary>
    /// Set only by UpdateConfiguration, and then only when a Configuration element exists.
    /// Otherwise it stays null.
    /// </summary>
    public ObjectIdentifier AlarmInhibitSourceObjectIdentifier { get; private set; } = null;

    public bool ChangeOfStateCountResetPulsed { get; set; }
    public bool ElapsedActiveTimeResetPulsed { get; set; }

    public uint ChangeOfStateCount
    {
      // Returns 0 when the standard object is not a binary input, and the setter drops the value
      // in that case, so this count only exists for binary objects.
      get => this.AsBinaryInput != null ? this.AsBinaryInput.ChangeOfStateCount : 0;
      set
      {
        if (this.AsBinaryInput != null)
        {
          this.AsBinaryInput.ChangeOfStateCount = value;
        }
      }
    }

    public uint ElapsedActiveTime
    {
      get => this.AsBinaryInput != null ? this.AsBinaryInput.ElapsedActiveTime : 0;
      set
      {
        if (this.AsBinaryInput != null)
        {
          this.AsBinaryInput.ElapsedActiveTime = value;
        }
      }
    }

    /// <summary>
    /// One lock object is created per resource and made public, so that code outside the class can
    /// lock on the same object.
    /// </summary>
    public object ElapsedActiveTimeLock { get; } = new object();
    public CancellationTokenSource ElapsedActiveTimeTokenSource { get; set; }

    /// <summary>
    /// COV is needed for most of these
    /// </summary>
    protected override bool IsCOVEnabled => true;

    public BacnetObjectResource AsBacnetResource => this;

    public IPInputResource(ResourceManager manager) : base(manager)
    {
    }

    protected override void UpdateConfiguration(XDocument document)
    {
      base.UpdateConfiguration(document);
      // When Configuration is missing, base configuration still applies but every setting below
      // keeps its earlier value.
      var configurationElement = document.Root.Element("Configuration");
      if (configurationElement != null)
      {
        #region Time Delay
        // A missing element gives a null string, and Convert.ToInt32 turns a null string into 0.
        // This applies to both COV send times as well.
        TimeDelayNormal.Value = Convert.ToInt32(configurationElement.Element("TimeDelayNormal")?.Value);
        #endregion

        #region Alarm Inhibit
        this.AlarmInhibitSourceObjectIdentifier = IPExtensions.ExtractNewAlarmInhibitSourceIdentifier(this, configurationElement);
        #endregion

        #region Bacnet
        Description.Value = configurationElement.Element("Description")?.Value;
        BroadcastMode.Value = configurationElement.Element("BroadcastMode")?.Value;
        CovMinSendTime.Value = Convert.ToInt32(configurationElement.Element("CovMinSendTime")?.Value);
        CovMaxSendTime.Value = Convert.ToInt32(configurationElement.Element("CovMaxSendTime")?.Value);
        // Each event text becomes null when either EventMessageTextsConfig or its child element is
        // absent.
        OffNormalText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("OffNormal")?.Value;
        FaultText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("Fault")?.Value;
        NormalText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("Normal")?.Value;
        #endregion
      }
    }

    public void ConfigureSecondChance()
    {
      // Sets up the alarm-inhibit source before configuring the trend log, both through
      // IPExtensions.
      IPExtensions.SetupAlarmInhibitSource(this);
      IPExtensions.ConfigureTrendLog(this);
    }

    protected override void EvaluateOutputs()
    {
      base.EvaluateOutputs();
      // Only binary signals track change-of-state count and elapsed active time, and this runs
      // after base evaluation.
      if (this.SignalCategory == SignalCategoryEnum.Binary)
      {
        // Converts the effective value into BinaryPV, which is the form the elapsed-time logic
        // takes.
        BinaryPV effectiveSignalValue = (BinaryPV)Convert.ToInt32(ActualEffectiveValue);

        this.EvaluateChangeOfStateCount();
        this.EvaluateElapsedActiveTime(effectiveSignalValue);
      }
    }
    protected override void OnDeleted()
    {
      // Releases the token source before base teardown runs.
      this.ReleaseTokenSource();
      base.OnDeleted();
    }
  }
}
