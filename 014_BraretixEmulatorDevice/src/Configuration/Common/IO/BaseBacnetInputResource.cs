/*
 * Configures and runs a BACnet input resource whose backing object is an analog, binary or
 * multi-state input, depending on what the configuration document produces. UpdateConfiguration
 * resets the standard object, records the object type, and then copies units, limits, event
 * settings and a default into whichever input type the object turned out to be. The As* casts then
 * route every later read and write to that object. ReadMemoryElementValue and
 * WriteMemoryElementValue map integer element codes onto those object fields and onto inherited
 * properties. CreateAlarmObject builds an alarm that matches the input kind, OnAlarmSetup and
 * CleanAlarm attach and detach the multi-state fault handler, and OnCOVTriggering adds a COV
 * increment test for analog inputs.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Braretix.Emulator.Device.Configuration.Common.IO
{
    using Braretix.Emulator.Device.DeviceEmulators;
    using Braretix.Emulator.Device.Bacnet.Alarm;
    using Braretix.Emulator.Device.Configuration.Common.Extensions;
    using Braretix.Emulator.Device.Model;
    using Braretix.Network.Data.Bacnet;
    using Braretix.Network.Data.Units;
    using System.Xml.Linq;
    using Braretix.Shared.Collections;
    using Braretix.Shared.Properties;

    /// <summary>
    /// Base class for bacnet input cotnroller
    /// </summary>


    public abstract class BaseBacnetInputResource : BaseBacnetIOResource, IAnalogBacnetStandardResource
    {
        /// <summary>   baseBacnet input resource.</summary>
        ///
        /// <param name="manager">  The manager.</param>
        public BaseBacnetInputResource(ResourceManager manager)
            : base(manager)
        {
        }

        #region Members

        /// <summary>
        /// Stays null until UpdateConfiguration finds a Configuration element, and the ObjectType
        /// getter throws for as long as it is null.
        /// </summary>
        ObjectType? m_ObjectType;

        #endregion

        #region Properties

        /// <summary>
        /// Gets the COV increment.
        /// </summary>
        /// <value>The COV increment.</value>
        public GenericProperty<float> CovIncrement { get; private set; }

        #endregion

        #region Overrides of BaseBacnetStandardObject

        /// <summary>
        /// Gets the type of the object.
        /// </summary>
        /// <value>The type of the object.</value>

        public override ObjectType ObjectType
        {
            get
            {
                // Reading ObjectType before any configuration has been applied raises
                // MemberAccessException, and the message carries the resource name.
                if (!m_ObjectType.HasValue)
                {
                    throw new MemberAccessException(string.Format("Object identifier for this hardware resource {0} has not been set yet!", this.Name));
                }

                return m_ObjectType.Value;
            }
        }

        #endregion


        #region Overrides of BaseBacnetIOResource

        /// <summary>
        /// Element code 12 is the one this input reports as its value resource, and it matches case
        /// 12 in both ReadMemoryElementValue and WriteMemoryElementValue.
        /// </summary>
        protected override int MemoryElementResourceValue
        {
            get { return 12; }
        }

        /// <summary>
        /// Each of these three casts returns null when the standard object is not of that type. The
        /// code below tests them for null, or tests StandardObject with "is", to decide which
        /// branch handles a call.
        /// </summary>
        protected AnalogInput AsAnalogInput { get { return this.StandardObject as AnalogInput; } }
        protected BinaryInput AsBinaryInput { get { return this.StandardObject as BinaryInput; } }
        protected MultiStateInput AsMultiStateInput { get { return this.StandardObject as MultiStateInput; } }


        /// <summary>
        /// Gets or sets the default.
        /// </summary>
        /// <value>The default.</value>
        public GenericProperty<object> Default { get; private set; }


        /// <summary>
        /// Gets the inputs signal category.
        /// </summary>
        /// <value>The inputs signal category.</value>
        protected override SignalCategoryEnum SignalCategory
        {
            // The type checks run in a fixed order, analog, then binary, then multi-state. Any
            // other standard object falls back to the base category.
            get
            {
                if (this.StandardObject is AnalogInput)
                    return SignalCategoryEnum.Analog;

                if (this.StandardObject is BinaryInput)
                    return SignalCategoryEnum.Binary;

                if (this.StandardObject is MultiStateInput)
                    return SignalCategoryEnum.MultiState;
                return base.SignalCategory;
            }
        }

        #endregion

        #region Overrides of BaseAlarmEmulator


        /// <summary>
        /// Gets the alarm value property of the binary input.
        /// </summary>
        /// <value>The alarm value property.</value>

        protected GenericBacnetProperty<BinaryPV> AlarmValueProperty { get { return AsBinaryInput.AlarmValueProperty; } }

        #endregion Overrides of BaseAlarmEmulator

        #region Methods
        /// <summary>
        /// Updates the configuration.
        /// </summary>
        /// <param name="document">The document.</param>

        protected override void UpdateConfiguration(XDocument document)
        {
            // The base configuration is applied first, and the input-specific settings follow only
            // when the root holds a Configuration element.
            base.UpdateConfiguration(document);
            // When the Configuration element is absent, nothing below runs, so the standard object
            // and m_ObjectType keep whatever state they had before.
            var configurationElement = document.Root.Element("Configuration");
            if (configurationElement != null)
            {
                //this function shoud be called explicitly
                //because the properies standardomnject and emulator will change
                this.ResetStandardObject();

                //we cannot update the ObjectIdentifier instance :(
                this.m_ObjectType = configurationElement.ExtractObjectIdentifier().ObjectType;

                // Analog branch. In the Convert calls below, a missing element passes null:
                // Convert.ToBoolean gives false, ToSingle gives 0 and ToUInt32 gives 0, while text
                // that does not parse throws.
                if (this.AsAnalogInput!=null)
                {
                    //seetting templates
                    AsAnalogInput.Units = UnitsManager.GetUnit(configurationElement.Element("Units")?.Value) ?? UnitsManager.GetUnit(EngineeringUnits.NoUnits);
                    // A missing EventDetectionEnable element yields false, which leaves event
                    // detection off.
                    AsAnalogInput.EventDetectionEnable = Convert.ToBoolean(configurationElement.Element("EventDetectionEnable")?.Value);

                    // The limit enable bits are built from the LimitEnable values that the helper
                    // reads out of the LimitEnable element. CreateAlarmObject later checks these
                    // bits for HighLimitEnable and LowLimitEnable.
                    AsAnalogInput.LimitEnable = new BitString<LimitEnable>(Helper.Instance.ReadEnumValues<LimitEnable>(configurationElement.Element("LimitEnable")));
                    // HighLimit, LowLimit and DeadBand become 0 when their elements are missing.
                    AsAnalogInput.HighLimit = Convert.ToSingle(configurationElement.Element("HighLimit")?.Value);
                    AsAnalogInput.LowLimit = Convert.ToSingle(configurationElement.Element("LowLimit")?.Value);
                    AsAnalogInput.Deadband = Convert.ToSingle(configurationElement.Element("DeadBand")?.Value);
                    // TimeDelay is stored unsigned, and CreateAlarmObject later casts it to int.
                    AsAnalogInput.TimeDelay = Convert.ToUInt32(configurationElement.Element("TimeDelay")?.Value);
                    NotifyType notifyType;
                    // The notify type is read from its own NotifyType element and set only when
                    // the text parses, so an earlier value stays otherwise.
                    if (Enum.TryParse(configurationElement.Element("NotifyType")?.Value, out notifyType))
                    {
                        AsAnalogInput.NotifyType = notifyType;
                    }

                    // EventEnable is replaced only when its element exists. Otherwise the earlier
                    // bits stay as they were.
                    if (configurationElement.Element("EventEnable") != null)
                    {
                        AsAnalogInput.EventEnable = new BitString<EventTransitionBits>(Helper.Instance.ReadEnumValues<EventTransitionBits>(configurationElement.Element("EventEnable")));
                    }

                    AsAnalogInput.NotificationClass = Convert.ToUInt32(configurationElement.Element("NotificationClass")?.Value);
                    // For analog inputs, Default holds a boxed float. That is why the next line
                    // can unbox it with (float). For example, a Default of "21.5" sets both
                    // Default and PresentValue to 21.5.
                    Default.Value = Convert.ToSingle(configurationElement.Element("Default")?.Value);
                    AsAnalogInput.PresentValue = (float)Default.Value;
                }
                else if (this.AsBinaryInput!=null)
                {
                    // The helper returns a pair: Item1 becomes the inactive text and Item2 becomes
                    // the active text.
                    var actionText = BaseBacnetBinaryValueResource.GetInactiveActionText(configurationElement);
                    AsBinaryInput.InactiveText=actionText.Item1;
                    AsBinaryInput.ActiveText=actionText.Item2;
                      
                    AsBinaryInput.EventDetectionEnable = Convert.ToBoolean(configurationElement.Element("EventDetectionEnable")?.Value);

                    AsBinaryInput.TimeDelay = Convert.ToUInt32(configurationElement.Element("TimeDelay")?.Value);
                    NotifyType notifyType;
                    // Enum.TryParse accepts either a member name or a numeric string. When parsing
                    // fails, NotifyType keeps its earlier value.
                    if (Enum.TryParse(configurationElement.Element("NotifyType")?.Value, out notifyType))
                    {
                        AsBinaryInput.NotifyType = notifyType;
                    }

                    BinaryPV alarmValue;
                    // AlarmValue is set only when the text parses as a BinaryPV. When it is
                    // changed, the ValueChanged handler wired in SetupBacnetProperties forwards it
                    // to the current alarm.
                    if (Enum.TryParse(configurationElement.Element("AlarmValue")?.Value, out alarmValue))
                    {
                        AsBinaryInput.AlarmValue = alarmValue;
                    }
                    if (configurationElement.Element("EventEnable") != null)
                    {
                        AsBinaryInput.EventEnable = new BitString<EventTransitionBits>(Helper.Instance.ReadEnumValues<EventTransitionBits>(configurationElement.Element("EventEnable")));
                    }

                    AsBinaryInput.NotificationClass = Convert.ToUInt32(configurationElement.Element("NotificationClass")?.Value);
                    // For binary inputs, Default holds a boxed int. For example, "1" gives 1, and
                    // PresentValue becomes the BinaryPV with value 1. A missing element gives 0.
                    Default.Value = Convert.ToInt32(configurationElement.Element("Default")?.Value);
                    AsBinaryInput.PresentValue = (BinaryPV)Default.Value;
                }
                else if (this.AsMultiStateInput != null)
                {
                    // StateText is cleared first, so a reload replaces the states instead of
                    // appending to them. When StateText is missing, the list stays empty.
                    AsMultiStateInput.StateText.Clear();
                    if (configurationElement.Element("StateText") != null)
                    {
                        // States are ordered by their item attribute rather than by document
                        // order. For example, elements with items 2, 1 and 3 end up in the order
                        // of items 1, 2, 3. An element without an item attribute makes the int
                        // cast throw.
                        AsMultiStateInput.StateText.AddRange(configurationElement.Element("StateText").Elements("CharacterString").Select(elt => new { Item = (int)elt.Attribute("item"), Value = elt.Value })
                                                                                                                                   .OrderBy(obj => obj.Item).Select(obj => obj.Value)
                                                                                                                                   .ToList());
                    }

                    // The number of states always follows the list that was just loaded. Three
                    // CharacterString elements give 3, and no StateText element gives 0.
                    AsMultiStateInput.NumberOfStates = (uint)AsMultiStateInput.StateText.Count;
                    AsMultiStateInput.EventDetectionEnable = Convert.ToBoolean(configurationElement.Element("EventDetectionEnable")?.Value);

                    AsMultiStateInput.TimeDelay = Convert.ToUInt32(configurationElement.Element("TimeDelay")?.Value);
                    NotifyType notifyType;
                    if (Enum.TryParse(configurationElement.Element("NotifyType")?.Value, out notifyType))
                    {
                        AsMultiStateInput.NotifyType = notifyType;
                    }

                    if (configurationElement.Element("AlarmValues") != null)
                    {
                        // Alarm and fault values are cleared first, so a reload replaces earlier
                        // entries. FaultValues is read only when AlarmValues exists, and
                        // the FaultValues element must then be present as well.
                        AsMultiStateInput.AlarmValues.Clear();
                        AsMultiStateInput.FaultValues.Clear();
                        // Each child element's text is parsed as uint through the XElement
                        // explicit conversion.
                        AsMultiStateInput.AlarmValues.AddRange(configurationElement.Element("AlarmValues").Elements()
                                                               .Select(elt => (uint)elt).ToList());
                        AsMultiStateInput.FaultValues.AddRange(configurationElement.Element("FaultValues").Elements()
                                                               .Select(elt => (uint)elt).ToList());
                    }
                    if (configurationElement.Element("EventEnable") != null)
                    {
                        AsMultiStateInput.EventEnable = new BitString<EventTransitionBits>(Helper.Instance.ReadEnumValues<EventTransitionBits>(configurationElement.Element("EventEnable")));
                    }

                    AsMultiStateInput.NotificationClass = Convert.ToUInt32(configurationElement.Element("NotificationClass")?.Value);
                    // Default holds a boxed int here as well, and it is converted to uint for the
                    // present value. For example, "2" gives present value 2.
                    Default.Value = Convert.ToInt32(configurationElement.Element("Default")?.Value);
                    AsMultiStateInput.PresentValue = Convert.ToUInt32(Default.Value);
                }
                else
                {
                    // When no input type matches, only a debug line is logged. m_ObjectType has
                    // already been set from the identifier by this point.
                    LoggingProvider.Resource.Debug(string.Format("No bacnet standard object input backing this resource {0}", this.Name));
                }
            }
        }

        /// <summary>
        /// Initializes the properties.
        /// It's a good idea to call the base class implementation after the
        /// child class implementation to initialie the default values after
        /// that the properties are sync with persisten data
        /// </summary>

        protected override void InitializeProperties()
        {
            // The base properties are initialized first, then CovIncrement and Default are added.
            // Default is typed as object because each input kind stores a different value type in
            // it.
            base.InitializeProperties();
            base.AddProperty(CovIncrement = new GenericProperty<float>(this, "CovIncrement"));
            base.AddProperty(this.Default = new GenericProperty<object>(this, "Default"));
            
        }

        /// <summary>
        /// Setups the bacnet properties.
        /// </summary>

        protected override void SetupBacnetProperties()
        {
            // Only binary inputs subscribe. Each later change to AlarmValue is pushed into the
            // alarm that is current at that moment.
            base.SetupBacnetProperties();
            if(this.SignalCategory==SignalCategoryEnum.Binary)
                this.AlarmValueProperty.ValueChanged += (_,__) =>
                                                        {
                                                            // Alarm can be null before an alarm has been set up,
                                                            // and in that case the change is not forwarded.
                                                            if (this.Alarm != null)
                                                                (this.Alarm as Braretix.Emulator.Device.Bacnet.Alarm.BacnetBinaryAlarm).AlarmValue = this.AlarmValueProperty.Value;
                                                        };
        }

        /// <summary>
        /// Reads the memory element value.
        /// </summary>
        /// <param name="memoryElementType">Type of the memory element.</param>
        /// <returns>System.Single.</returns>
        public override float ReadMemoryElementValue(int memoryElementType)
        {
            // Each supported code maps to one field or property. Codes that are not listed return
            // NaN rather than throwing, which differs from WriteMemoryElementValue.
            switch (memoryElementType)
            {
                case 12:
                    // While InService is true, the configured Default is returned. Otherwise the
                    // present value of whichever input type backs the resource is returned, or NaN
                    // when none does.
                    return this.InService ? Convert.ToSingle(this.Default.Value) : this.StandardObject is AnalogInput ? this.AsAnalogInput.PresentValue : this.StandardObject is BinaryInput ? Convert.ToSingle(this.AsBinaryInput.PresentValue) : this.StandardObject is MultiStateInput ? Convert.ToSingle(this.AsMultiStateInput.PresentValue) : float.NaN;
                case 14:
                    // The status flags are packed into an integer bitmask by the helper and then
                    // returned as a float.
                    return Convert.ToSingle(Helper.Instance.GetBitMaskValue<StatusFlags>(this.StatusFlags));
                case 15:
                    // Takes the event state from the first non-null input view. When no input type
                    // backs the resource, the result is 0.
                    return Convert.ToSingle(this.AsAnalogInput?.EventState ?? this.AsBinaryInput?.EventState ?? this.AsMultiStateInput?.EventState ?? 0);
                    case 99:
                    // The boolean is returned as 1 or 0.
                    return Convert.ToSingle(this.ForceCov.Value);

                    case 16:
                    // Reliability is read the same way as the event state, and the result is 0
                    // when there is no backing input.
                    return Convert.ToSingle(this.AsAnalogInput?.Reliability ?? this.AsBinaryInput?.Reliability ?? this.AsMultiStateInput?.Reliability ?? 0);
                case 174:
                    return Convert.ToSingle(this.TriggerBroadcast.Value);
                case 129:
                    // Code 129 reads through GetUpdateReceived, while a write to code 129 sets
                    // UpdateReceived directly.
                    return this.GetUpdateReceived();
                // For binary inputs this returns the alarm value, and for analog inputs it returns
                // AlarmSetpoint. Multi-state inputs get NaN.
                case 113:
                    if (this.SignalCategory == SignalCategoryEnum.Binary)
                        return Convert.ToSingle(this.AsBinaryInput.AlarmValue);
                    else if (this.SignalCategory == SignalCategoryEnum.Analog)
                        return Convert.ToSingle(this.AlarmSetpoint.Value);
                    else
                        return Single.NaN;
                // The change-of-state count exists only on binary inputs. Every other input kind
                // reads NaN.
                case 181:
                    {
                        if (this.AsBinaryInput != null) return this.AsBinaryInput.ChangeOfStateCount;
                        return float.NaN;
                    }

                // The elapsed active time also exists only on binary inputs, and other kinds read
                // NaN.
                case 182:
                    {
                        if (this.AsBinaryInput != null) return this.AsBinaryInput.ElapsedActiveTime;
                        return float.NaN;
                    }
                default:
                    return Single.NaN;
            }
        }
        /// <summary>
        /// Writes the memory element value.
        /// </summary>
        /// <param name="memoryElementType">Type of the memory element.</param>
        /// <param name="value">The value.</param>

        public override void WriteMemoryElementValue(int memoryElementType, float value)
        {
            // Codes that are not listed throw NotSupportedException. When the resource has no
            // matching input type, a supported code is silently ignored.
            switch (memoryElementType)
            {
                // The float is truncated by the integer casts. For example, 1.7 gives 1, which
                // becomes BinaryPV 1 for a binary input, and 3.9 gives present value 3 for a
                // multi-state input.
                case 12:
                    if (this.StandardObject is AnalogInput)
                        this.AsAnalogInput.PresentValue = value;
                    else if (this.StandardObject is BinaryInput)
                        this.AsBinaryInput.PresentValue = (BinaryPV)(int)value;
                    else if (this.StandardObject is MultiStateInput)
                        this.AsMultiStateInput.PresentValue = (uint)value;
                    break;
                // The float is truncated to int and cast to EventState, whatever the input type.
                case 15:
                    if (this.StandardObject is AnalogInput)
                        this.AsAnalogInput.EventState = (EventState)(int)value;
                    else if (this.StandardObject is BinaryInput)
                        this.AsBinaryInput.EventState = (EventState)(int)value;
                    else if (this.StandardObject is MultiStateInput)
                        this.AsMultiStateInput.EventState = (EventState)(int)value;
                    break;
                // Code 14, the status flags, can be read but not written, so a write throws.
                case 14:
                    throw new NotSupportedException(String.Format("BaseBacnetInputResource::WriteMemoryElementValue::HardwareInputFlag::the MemoryElement {0} not supported in the resource {1}", memoryElementType, this.GetType().Name));
                // Any nonzero value becomes true, and 0 becomes false.
                case 99:
                    this.ForceCov.Value = Convert.ToBoolean(value);
                    break;
                case 16:
                   if(this.StandardObject is AnalogInput)
                        this.AsAnalogInput.Reliability = (Reliability)(int)value;
                    else if (this.StandardObject is BinaryInput)
                        this.AsBinaryInput.Reliability = (Reliability)(int)value;
                    else if (this.StandardObject is MultiStateInput)
                        this.AsMultiStateInput.Reliability = (Reliability)(int)value;
                    break;                
                case 174:
                    this.TriggerBroadcast.Value = Convert.ToBoolean(value);
                    break;
                case 129:
                    this.UpdateReceived.Value = Convert.ToBoolean(value);
                    break;
                // Binary inputs write their alarm value and analog inputs write AlarmSetpoint. For
                // multi-state inputs the write does nothing.
                case 113:
                    if (this.SignalCategory == SignalCategoryEnum.Binary)
                        this.AsBinaryInput.AlarmValue = (BinaryPV)(int)value;
                    else if (this.SignalCategory == SignalCategoryEnum.Analog)
                        this.AlarmSetpoint.Value = value;
                    break;

                default:
                    throw new NotSupportedException(String.Format("BaseBacnetInputResource::WriteMemoryElementValue::default::the MemoryElement {0} not supported in the resource {1}", memoryElementType, this.GetType().Name));

            }
        }

        /// <summary>
        /// Create alarm object instance
        /// </summary>
        /// <returns>System.Nullable&lt;BacnetAlarm&gt;.</returns>
        protected override IAlarm CreateAlarmObject()
        {
            // The alarm is built from the object's current settings. This means
            // UpdateConfiguration has to run first, or the alarm gets whatever defaults the object
            // holds.
            if (this.StandardObject is AnalogInput)
            {
                // High and low limit checking are turned on from the LimitEnable bits. The
                // unsigned TimeDelay is cast to int, and the time service comes from the emulator.
                return new Braretix.Emulator.Device.Bacnet.Alarm.BacnetAnalogAlarm(this.AsAnalogInput.EventDetectionEnable, this.AsAnalogInput.LimitEnable.Contains(LimitEnable.HighLimitEnable), this.AsAnalogInput.HighLimit, this.AsAnalogInput.LimitEnable.Contains(LimitEnable.LowLimitEnable), this.AsAnalogInput.LowLimit, this.AsAnalogInput.Deadband, (int)this.AsAnalogInput.TimeDelay, this.TimeDelayNormal.Value, Manager.Emulator.GetService<TimeService>());
            }
            else if (this.StandardObject is BinaryInput)
            {
                return new Braretix.Emulator.Device.Bacnet.Alarm.BacnetBinaryAlarm(this.AsBinaryInput.EventDetectionEnable, this.AsBinaryInput.AlarmValue, (int)this.AsBinaryInput.TimeDelay, this.TimeDelayNormal.Value, Manager.Emulator.GetService<TimeService>());
            }
            else if (this.StandardObject is MultiStateInput)
            {
                // ToList hands the alarm a new list that holds the current alarm values.
                return new Braretix.Emulator.Device.Bacnet.Alarm.BacnetMultiStateAlarm(this.AsMultiStateInput.EventDetectionEnable, this.AsMultiStateInput.AlarmValues.ToList(), this.AsMultiStateInput.FaultValues, (int)this.AsMultiStateInput.TimeDelay, this.TimeDelayNormal.Value, Manager.Emulator.GetService<TimeService>());
            }

            // A resource whose standard object is none of the three input types cannot create an
            // alarm, so the call throws.
            throw new InvalidOperationException();
        }
        /// <summary>
        /// Called when alarm instance is setup.
        /// </summary>
        protected override void OnAlarmSetup()
        {
            // Only multi-state alarms report fault changes, and CleanAlarm removes this
            // subscription again.
            if (this.SignalCategory == SignalCategoryEnum.MultiState)
            {
                (this.Alarm as Braretix.Emulator.Device.Bacnet.Alarm.BacnetMultiStateAlarm).FaultChangedEventHandler += Alarm_FaultChangedEventHandler;
            }
        }
        /// <summary>
        /// Handles the FaultChangedEventHandler event of the Alarm control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="args">The <see cref="EventhangedEventArgs"/> instance containing the event data.</param>
        private void Alarm_FaultChangedEventHandler(object sender, EventhangedEventArgs args)
        {
            // Fault changes from the alarm are turned into updates of the Fault status flag.
            this.UpdateStatusFlag(args, Network.Data.Bacnet.StatusFlags.Fault);
        }

        /// <summary>
        /// Sets the property that matches the identifier on the standard object, then persists the
        /// record. The priority-changed notification comes last, so it sees the value that was
        /// stored.
        /// </summary>
        public override void WriteProperty(PropertyIdentifier propertyId, int arrayIndex, int priority, object value)
        {
            this.StandardObject.Properties.GetPropertyFromIdentifier(propertyId).Value = value;
            AddOrUpdatePersistencyRecord();
            OnPriorityValueChanged(priority);
        }

        /// <summary>
        /// The base rule decides first. Analog inputs must also move by at least CovIncrement,
        /// unless there is no earlier value. For example, with an increment of 0.5 and an old value
        /// of 20.0, a new value of 20.3 gives false and 20.6 gives true.
        /// </summary>
        protected override bool OnCOVTriggering(float? oldEffectiveValue)
        {
            bool result = base.OnCOVTriggering(oldEffectiveValue);
            if (this.SignalCategory == SignalCategoryEnum.Analog)
                result &= !oldEffectiveValue.HasValue || Math.Abs(this.ActualEffectiveValue.Value - oldEffectiveValue.Value) >= this.CovIncrement.Value;
            return result;
        }

        protected override void CleanAlarm()
        {           
            // The fault handler is detached before the base cleanup runs, so the old alarm no
            // longer updates the status flags.
            if(this.Alarm is Braretix.Emulator.Device.Bacnet.Alarm.BacnetMultiStateAlarm)
                ((Braretix.Emulator.Device.Bacnet.Alarm.BacnetMultiStateAlarm)this.Alarm).FaultChangedEventHandler -= Alarm_FaultChangedEventHandler;
            base.CleanAlarm();

        }
        #endregion
    }
}
