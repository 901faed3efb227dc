/*
 * Links a BACnet Loop object to a PidLoopCore engine. InitializeProperties registers the
 * resource's own properties. UpdateConfiguration reads the root's Configuration element into both
 * the Loop object and those properties, then copies the tuning values into the engine.
 * SetupBacnetProperties starts an empty status-flag set and ties the OutOfService flag and
 * InService to the OutOfService property. Derived classes call UpdateReliabilityAndFlags to turn
 * the engine's Enable, Setpoint and PresentValue into a Reliability value and the Fault and
 * Overridden flags.
 */
namespace Braretix.Emulator.Device.Configuration.Common
{
    using Braretix.Emulator.Device.DeviceEmulators;
    using Braretix.Network.Data.Bacnet;
    using Braretix.Network.Data.Units;
    using Braretix.Shared.Properties;

    using System;
    using System.Xml.Linq;

    using Action = Braretix.Network.Data.Bacnet.Action;

    public abstract class BasePidLoopResource : BacnetObjectResource
    {
        #region Fields

        /// <summary>
        /// Assigned once in the constructor and kept for the life of the resource.
        /// UpdateConfiguration only overwrites its settings, so state held inside the engine is not
        /// reset by a reconfiguration.
        /// </summary>
        private PidLoopCore m_PidLoop;

        #endregion

        #region Properties

        public override ObjectType ObjectType => ObjectType.Loop;

        /// <summary>
        /// Hides the base StandardObject behind a Loop-typed view. The cast throws
        /// InvalidCastException if the base object is not a Loop.
        /// </summary>
        public new Loop StandardObject => (Loop)base.StandardObject;

        /// <summary>
        /// The broadcast mode (/PollTimeSec) used to send the object values to a third party device.
        /// </summary>
        public GenericProperty<string> BroadcastMode
        {
            get;
            private set;
        }

        /// <summary>
        /// Min time in seconds between 2 COV
        /// </summary>
        public GenericProperty<int> CovMinSendTime
        {
            get;
            private set;
        }

        /// <summary>
        /// Max time in seconds between 2 COV
        /// </summary>
        public GenericProperty<int> CovMaxSendTime
        {
            get;
            private set;
        }

        /// <summary>
        /// COV increment of the present value in the controlled variable units.
        /// </summary>
        public GenericProperty<int> CovIncrement
        {
            get;
            private set;
        }

        /// <summary>
        /// Sets the maximum acceptable deviation of the present value from the setpoint in the controlled variable units.
        /// </summary>
        public GenericProperty<float> LoopDeadband
        {
            get;
            private set;
        }

        /// <summary>
        /// Sets the time period over which the output limit is allowed to change from its previous value to its new value in seconds
        /// </summary>
        public GenericProperty<int> RampTime
        {
            get;
            private set;
        }

        /// <summary>
        /// Time required to wind around delay in seconds
        /// </summary>
        public GenericProperty<int> SaturationTime
        {
            get;
            private set;
        }

        /// <summary>
        /// the windup delay should start when the output is at the lower limit
        /// </summary>
        public GenericProperty<bool> SaturationLowLimitEnable
        {
            get;
            private set;
        }

        /// <summary>
        /// the windup delay should start when the output is at the high limit
        /// </summary>
        public GenericProperty<bool> SaturationHighLimitEnable
        {
            get;
            private set;
        }

        /// <summary>
        /// The loop engine
        /// </summary>
        protected PidLoopCore PidLoopEngine => m_PidLoop;


        #endregion

        #region Ctor

        /// <summary>
        /// Ctor
        /// </summary>
        /// <param name="manager">The resource manager.</param>
        public BasePidLoopResource(ResourceManager manager)
                                            : base(manager)
        {
            // Created before any configuration is read, so PidLoopEngine is set by the time
            // derived classes or UpdateConfiguration use it.
            m_PidLoop = new PidLoopCore();
        }

        #endregion

        #region Overrides of Resource

        /// <inheritDoc />
        protected override void InitializeProperties()
        {
            base.InitializeProperties();

            // These getters stay null until this method has run. UpdateConfiguration dereferences
            // every one of them, so it depends on initialization having happened first.
            this.AddProperty(this.BroadcastMode = new GenericProperty<string>(this, nameof(BroadcastMode)));
            this.AddProperty(this.CovMinSendTime = new GenericProperty<int>(this, nameof(CovMinSendTime)));
            this.AddProperty(this.CovMaxSendTime = new GenericProperty<int>(this, nameof(CovMaxSendTime)));
            this.AddProperty(this.CovIncrement = new GenericProperty<int>(this, nameof(CovIncrement)));
            this.AddProperty(this.LoopDeadband = new GenericProperty<float>(this, nameof(LoopDeadband)));
            this.AddProperty(this.RampTime = new GenericProperty<int>(this, nameof(RampTime)));
            this.AddProperty(this.SaturationTime = new GenericProperty<int>(this, nameof(SaturationTime)));
            this.AddProperty(this.SaturationLowLimitEnable = new GenericProperty<bool>(this, nameof(SaturationLowLimitEnable)));
            this.AddProperty(this.SaturationHighLimitEnable = new GenericProperty<bool>(this, nameof(SaturationHighLimitEnable)));
        }

        protected override void SetupBacnetProperties()
        {
            base.SetupBacnetProperties();
            // Each setup replaces any earlier flags with an empty BitString. Flags are then
            // rebuilt by the handler below and by UpdateReliabilityAndFlags rather than carried
            // over.
            this.StandardObject.StatusFlags = new BitString<StatusFlags>();

            // The handler is attached only when OutOfService exists and is a
            // GenericBacnetProperty<bool>. Otherwise out-of-service changes are not reflected in
            // the flags or in InService.
            if (this.StandardObject.Properties.GetPropertyFromIdentifier(PropertyIdentifier.OutOfService) is GenericBacnetProperty<bool> outOfService)
            {
                outOfService.ValueChanged += (_, __) =>
                {
                    // For example, OutOfService set to true adds the OutOfService flag and sets
                    // InService to false; setting it back to false reverses both.
                    this.UpdateStatusFlag(outOfService.Value, StatusFlags.OutOfService);
                    this.InService = !outOfService.Value;
                };
            }
        }

        /// <summary>
        /// Update the status flag
        /// </summary>
        protected void UpdateStatusFlag(bool isOn, StatusFlags flag)
        {
            // The flag is added or removed only when it is not already in the requested state, so
            // repeating a call with the same value leaves the set unchanged.
            if (isOn == true &&
                this.StandardObject.StatusFlags.Contains(flag) == false)
            {
                this.StandardObject.StatusFlags.Add(flag);
            }
            else if (isOn == false &&
                    this.StandardObject.StatusFlags.Contains(flag) == true)
            {
                this.StandardObject.StatusFlags.Remove(flag);
            }
        }

        /// <inheritDoc />
        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);

            // Every read below dereferences element, so the document root must have a
            // Configuration child; without one the first read throws NullReferenceException.
            XElement element = document.Root.Element("Configuration");

            // A missing numeric element gives null, which Convert.ToSingle and Convert.ToInt32
            // turn into 0. Text that is not a number throws FormatException.
            this.StandardObject.ProportionalConstant = Convert.ToSingle(element.Element(nameof(Loop.ProportionalConstant))?.Value);
            this.StandardObject.IntegralConstant = Convert.ToSingle(element.Element(nameof(Loop.IntegralConstant))?.Value);
            this.StandardObject.DerivativeConstant = Convert.ToSingle(element.Element(nameof(Loop.DerivativeConstant))?.Value);
            // Units are parsed from the ControlledVariableUnits element, which must hold an
            // EngineeringUnits name or number; without that element the units stay.
            if (element.Element(nameof(Loop.ControlledVariableUnits)) != null)
            {
                this.StandardObject.ControlledVariableUnits = (EngineeringUnits)Enum.Parse(typeof(EngineeringUnits), element.Element(nameof(Loop.ControlledVariableUnits)).Value);
            }
            this.StandardObject.Bias = Convert.ToSingle(element.Element(nameof(Loop.Bias))?.Value);
            // Action is required here. A missing element passes null to Enum.Parse, which throws
            // ArgumentNullException, and the text must be an Action name or number.
            this.StandardObject.Action = (Action)Enum.Parse(typeof(Action), element.Element(nameof(Loop.Action))?.Value);

            // Description is set to null when its element is absent, while ControlledVariableUnits
            // keeps its previous value in that case.
            this.Description.Value = element.Element(nameof(Description))?.Value;
            this.BroadcastMode.Value = element.Element(nameof(BroadcastMode))?.Value;
            this.CovMinSendTime.Value = Convert.ToInt32(element.Element(nameof(CovMinSendTime))?.Value);
            this.CovMaxSendTime.Value = Convert.ToInt32(element.Element(nameof(CovMaxSendTime))?.Value);
            this.CovIncrement.Value = Convert.ToInt32(element.Element(nameof(CovIncrement))?.Value);
            this.LoopDeadband.Value = Convert.ToSingle(element.Element(nameof(LoopDeadband))?.Value);
            this.RampTime.Value = Convert.ToInt32(element.Element(nameof(RampTime))?.Value);
            this.SaturationTime.Value = Convert.ToInt32(element.Element(nameof(SaturationTime))?.Value);
            // Convert.ToBoolean maps a missing element to false. It accepts only True or False
            // text, in any case, and throws FormatException otherwise.
            this.SaturationLowLimitEnable.Value = Convert.ToBoolean(element.Element(nameof(SaturationLowLimitEnable))?.Value);
            this.SaturationHighLimitEnable.Value = Convert.ToBoolean(element.Element(nameof(SaturationHighLimitEnable))?.Value);

            // The engine is filled only after the Loop object has been updated, so it gets the
            // values just parsed. Its Action flag is true only for Action.Reverse.
            m_PidLoop.Action = (StandardObject.Action == Action.Reverse);
            m_PidLoop.Bias = StandardObject.Bias;
            m_PidLoop.DeadBand = LoopDeadband.Value;
            // The gains pass through unchanged: DerivativeConstant becomes DerivativeTime,
            // IntegralConstant becomes IntegralTime and ProportionalConstant becomes
            // ProportionalBand. Deadband, ramp and saturation settings come from the resource
            // properties instead of the Loop object.
            m_PidLoop.DerivativeTime = StandardObject.DerivativeConstant;
            m_PidLoop.IntegralTime = StandardObject.IntegralConstant;
            m_PidLoop.ProportionalBand = StandardObject.ProportionalConstant;
            m_PidLoop.RampTime = this.RampTime.Value;
            m_PidLoop.SaturationHighLimitEnable = this.SaturationHighLimitEnable.Value;
            m_PidLoop.SaturationLowLimitEnable = this.SaturationLowLimitEnable.Value;
            m_PidLoop.SaturationTime = this.SaturationTime.Value;
        }

        /// <summary>
        /// The checks stop at the first match. A disabled engine (Enable exactly 0) gives
        /// UnreliableOther even when Setpoint is NaN. Otherwise a NaN Setpoint or PresentValue
        /// gives OpenLoop. Only an enabled loop with both values numeric reports NoFaultDetected.
        /// </summary>
        protected void UpdateReliabilityAndFlags()
        {
            if (PidLoopEngine.GetValue(PropertyType.Enable) == 0.0f)
            {
                StandardObject.Reliability = Reliability.UnreliableOther;
            }
            else if (Single.IsNaN(PidLoopEngine.GetValue(PropertyType.Setpoint)))
            {
                StandardObject.Reliability = Reliability.OpenLoop;
            }
            else if (Single.IsNaN(PidLoopEngine.GetValue(PropertyType.PresentValue)))
            {
                StandardObject.Reliability = Reliability.OpenLoop;
            }
            else
            {
                this.StandardObject.Reliability = Reliability.NoFaultDetected;
            }

            // Flags are touched only when HasChanged reports a change on the reliability property,
            // and Save is called before they are updated. For example, a healthy loop whose Enable
            // drops to 0 moves to UnreliableOther, which adds both Fault and Overridden.
            if(this.StandardObject.ReliabilityProperty.HasChanged() == true)
            {
                this.StandardObject.ReliabilityProperty.Save();

                // Update status flags
                if(this.StandardObject.Reliability != Reliability.NoFaultDetected)
                {
                    if(this.StandardObject.StatusFlags.Contains(StatusFlags.Fault) == false)
                    {
                        this.StandardObject.StatusFlags.Add(StatusFlags.Fault);
                    }
                }
                else
                {
                    this.StandardObject.StatusFlags.Remove(StatusFlags.Fault);
                }

                // Only a disabled engine produces UnreliableOther, so Overridden is present
                // exactly when Reliability is UnreliableOther and absent for OpenLoop or
                // NoFaultDetected.
                if(this.PidLoopEngine.GetValue(PropertyType.Enable) == 0.0f)
                {
                    if(this.StandardObject.StatusFlags.Contains(StatusFlags.Overridden) == false)
                    {
                        this.StandardObject.StatusFlags.Add(StatusFlags.Overridden);
                    }
                }
                else
                {
                    this.StandardObject.StatusFlags.Remove(StatusFlags.Overridden);
                }
            }
        }

        #endregion
    }
}
