/*
 * Emulates a counter driven by the emulator's TimeService. The constructor registers a local
 * handler, and on each notification an enabled timer adds one to Value when counting up or
 * subtracts one, stopping at zero, when counting down. InitializeProperties registers the four
 * properties, and the getters fetch them by name from the base Properties collection on first use.
 * UpdateConfiguration reads TimeBase and Direction from the Timer/Configuration element. SetValue
 * scales a float in that time base into Value in seconds.
 */
namespace Braretix.Emulator.Device.Configuration.Common
{
    using System;
    using System.Xml.Linq;

    using Braretix.Emulator.Device.DeviceEmulators;
    using Braretix.Shared.Properties;

    public abstract class BaseTimerResource : Resource
    {
        #region Fields

        /// <summary>
        /// Caches filled on first access by the getters below. Each cast assumes the entry under
        /// that name was registered with the matching GenericProperty type.
        /// </summary>
        private GenericProperty<bool> m_EnabledProperty;
        private GenericProperty<TimerTimeBase> m_TimeBaseProperty;
        private GenericProperty<int> m_ValueProperty;
        private GenericProperty<TimerDirection> m_DirectionProperty;

        #endregion

        #region Properties

        public GenericProperty<bool> Enabled
        {
            get
            {
                if (m_EnabledProperty == null)
                {
                    // The name lookup needs InitializeProperties to have added the entry. An entry
                    // of another type under this name makes the cast throw InvalidCastException.
                    m_EnabledProperty = (GenericProperty<bool>)base.Properties[nameof(Enabled)];
                }
                return m_EnabledProperty;
            }

        }

        public GenericProperty<int> Value
        {
            get
            {
                if (m_ValueProperty == null)
                {
                    m_ValueProperty = (GenericProperty<int>)base.Properties[nameof(Value)];
                }
                return m_ValueProperty;
            }

        }

        public GenericProperty<TimerTimeBase> TimeBase
        {
            get
            {
                if (m_TimeBaseProperty == null)
                {
                    m_TimeBaseProperty =
                        (GenericProperty<TimerTimeBase>)
                        base.Properties[nameof(TimeBase)];
                }
                return m_TimeBaseProperty;
            }
        }

        public GenericProperty<TimerDirection> Direction
        {
            get
            {
                if (m_DirectionProperty == null)
                {
                    m_DirectionProperty =
                        (GenericProperty<TimerDirection>)
                        base.Properties[nameof(Direction)];
                }
                return m_DirectionProperty;
            }
        }

        #endregion

        #region Ctor

        /// <summary>
        /// Ctor
        /// </summary>
        /// <inheritDoc />
        public BaseTimerResource(ResourceManager manager)
                                                        : base(manager)
        {
            TimeService timeService = this.Manager.Emulator.GetService<TimeService>();
            if (timeService != null)
            {
                // Registration is skipped when the emulator has no TimeService. Value then changes
                // only through SetValue or direct writes.
                timeService.RegisterForTimeIntervalNotification(TimerEventHandler);
            }

            // A local function captured at registration. OnDeleted unregisters by passing this
            // resource rather than the handler.
            void TimerEventHandler(object sender, EventArgs e)
            {
                if (Enabled.Value)
                {
                    if (Direction.Value == TimerDirection.CountUp)
                    {
                        Value.Value++;
                    }
                    else
                    {
                        // Counting down stops at zero, so ticks never take Value below 0. Counting
                        // up has no upper check.
                        if (Value.Value > 0)
                        {
                            Value.Value--;
                        }
                    }
                }
            }
        }

        #endregion

        #region Overrides

        protected override void InitializeProperties()
        {
            base.InitializeProperties();

            this.AddProperty(new GenericProperty<bool>(this, nameof(Enabled)));
            this.AddProperty(new GenericProperty<int>(this, nameof(Value)));
            // TimeBase defaults to Seconds and Direction to CountUp until UpdateConfiguration
            // overwrites them.
            this.AddProperty(new GenericProperty<TimerTimeBase>(this, nameof(TimeBase), TimerTimeBase.Seconds));
            this.AddProperty(new GenericProperty<TimerDirection>(this, nameof(Direction), TimerDirection.CountUp));
        }

        protected override void OnDeleted()
        {
            TimeService timeService = this.Manager.Emulator.GetService<TimeService>();
            if (timeService != null)
            {
                timeService.UnregisterObjectForTimeIntervalNotification(this);
            }
        }

        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);

            // The root element must be named Timer. Any missing step in the chain yields null, and
            // Enum.Parse then throws ArgumentNullException.
            this.TimeBase.Value = (TimerTimeBase)Enum.Parse(typeof(TimerTimeBase), document.Element("Timer")?.Element("Configuration")?.Element(nameof(TimeBase))?.Value);
            this.Direction.Value = (TimerDirection)Enum.Parse(typeof(TimerDirection), document.Element("Timer")?.Element("Configuration")?.Element(nameof(Direction))?.Value);
        }

        #endregion
        #region Method

        public void SetValue(float value)
        {
            // NaN is mapped to 0 before scaling, so the int casts below receive a number.
            if (Single.IsNaN(value))
            {
                value = 0.0f;
            }

            // Value is kept in seconds. For example, 1.5 with Minutes gives (int)90.0 = 90, and
            // 0.5 with Hours gives 1800. Fractions are truncated toward zero, and a TimeBase
            // outside these four cases leaves Value unchanged.
            switch (this.TimeBase.Value)
            {
                case TimerTimeBase.Seconds:
                    Value.Value = (int)value;
                    break;
                case TimerTimeBase.Minutes:
                    Value.Value = (int)(value * 60);
                    break;
                case TimerTimeBase.Hours:
                    Value.Value = (int)(value * 60 * 60);
                    break;
                case TimerTimeBase.Days:
                    Value.Value = (int)(value * 60 * 60 * 24);
                    break;
            }
        }

        #endregion
    }
}
