/*
 * Provides the shared IP output resource that the IP output types derive from. It mirrors the IP
 * input base but uses the binary output object. UpdateConfiguration reads the BACnet settings and
 * the alarm-inhibit source from the Configuration element. The second configuration pass sets up
 * the alarm-inhibit source and the trend log. After base evaluation, binary signals update their
 * change-of-state count and elapsed active time. On deletion the token source is released before
 * base teardown.
 */
using System;
using System.Xml.Linq;
using Braretix.Emulator.Device.Configuration.Common;
using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.ControlEngine.IP;
using Braretix.Emulator.Device.ControlEngine.StackBased;
using Braretix.Emulator.Device.DeviceEmulators.IP;
using Braretix.Network.Data.Bacnet;
using Braretix.Emulator.Device.ControlEngine;
using Braretix.Shared;
using Braretix.Emulator.Device.Configuration.IP.Extensions;
using System.Threading;
using Braretix.Emulator.Device.Configuration.Common.Extensions;

namespace Braretix.Emulator.Device.Configuration.IP.IO
{
  public class IPOutputResource : BaseBacnetOutputResource, IBinaryBacnetStandardResource, ISupportAlarmInhibit, IResourceConfigureSecondChance, ITrendable
  {
    /// <summary>
    /// Set only when a Configuration element is present. Otherwise it stays null.
    /// </summary>
    public ObjectIdentifier AlarmInhibitSourceObjectIdentifier { get; private set; } = null;

    public bool ChangeOfStateCountResetPulsed { get; set; }
    public bool ElapsedActiveTimeResetPulsed { get; set; }

    public uint ChangeOfStateCount
    {
      // Returns 0 and ignores assignments unless the standard object is a binary output.
      get => this.AsBinaryOutput != null ? this.AsBinaryOutput.ChangeOfStateCount : 0;
      set
      {
        if (this.AsBinaryOutput != null)
        {
          this.AsBinaryOutput.ChangeOfStateCount = value;
        }
      }
    }

    public uint ElapsedActiveTime
    {
      // Elapsed active time is also only kept on a binary output, so other objects read 0 and
      // ignore writes.
      get => this.AsBinaryOutput != null ? this.AsBinaryOutput.ElapsedActiveTime : 0;
      set
      {
        if (this.AsBinaryOutput != null)
        {
          this.AsBinaryOutput.ElapsedActiveTime = value;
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

    public IPOutputResource(ResourceManager manager) : base(manager)
    {
    }

    protected override void UpdateConfiguration(XDocument document)
    {
      base.UpdateConfiguration(document);
      // Without a Configuration element only base configuration applies, and none of the values
      // below change.
      var configurationElement = document.Root.Element("Configuration");
      if (configurationElement != null)
      {
        #region Time Delay
        // A missing element gives a null string, which Convert.ToInt32 turns into 0. The same is
        // true of both COV send times.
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
        // Each event text becomes null when EventMessageTextsConfig or its child element is
        // absent.
        OffNormalText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("OffNormal")?.Value;
        FaultText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("Fault")?.Value;
        NormalText.Value = configurationElement.Element("EventMessageTextsConfig")?.Element("Normal")?.Value;
        #endregion
      }
    }
    public void ConfigureSecondChance()
    {
      // Alarm-inhibit source setup runs first, followed by trend log configuration.
      IPExtensions.SetupAlarmInhibitSource(this);
      IPExtensions.ConfigureTrendLog(this);
    }
    protected override void EvaluateOutputs()
    {
      base.EvaluateOutputs();
      // Binary bookkeeping runs after base evaluation and only for binary signals.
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
