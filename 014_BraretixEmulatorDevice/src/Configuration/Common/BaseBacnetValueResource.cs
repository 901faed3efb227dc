namespace Braretix.Emulator.Device.Configuration.Common
{
    using System;
    using System.Xml.Linq;

    using Braretix.Shared.Properties;

    /// <summary>
    /// Flags a BACnet <see cref="Resource"/> as standard which means it supports all standard mandatory BACnet Properties.
    /// 
    /// This is a base class for standard resources which have a single value.
    /// </summary>
    public abstract class BaseBacnetValueResource : BaseBacnetStandardResource
    {
        #region Properties

        /// <summary>
        /// Commandable at the level of the resource, not the command property in the standard object
        /// </summary>
        public GenericProperty<bool> Commandable
        {
            get;
            private set;
        }

        /// <summary>
        /// Only declared and registered here; nothing in this class reads or sets its value.
        /// </summary>
        public GenericProperty<bool> Persist16
        {
            get;
            private set;
        }

        #endregion

        #region Ctor

        /// <summary>
        /// Ctor
        /// </summary>
        /// <param name="manager">The resource manager.</param>
        public BaseBacnetValueResource(ResourceManager manager)
            : base(manager)
        {

        }

        #endregion

        #region Overrides of BaseBacnetStandardResource 

        /// <inheritDoc/>
        protected override void InitializeProperties()
        {
            base.InitializeProperties();

            this.AddProperty(this.Commandable = new GenericProperty<bool>(this, nameof(Commandable)));
            this.AddProperty(this.Persist16 = new GenericProperty<bool>(this, nameof(Persist16)));
        }

        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);

            // Without a Configuration element the COV times and Commandable keep their previous
            // values.
            XElement xElement = document.Root.Element("Configuration");

            if (xElement != null)
            {
                // A missing element becomes 0; with both at 0 the COV wait has no minimum and,
                // since max is not above min, never forces a send.
                this.CovMinSendTime.Value = Convert.ToInt32(xElement.Element("CovMinSendTime")?.Value);
                this.CovMaxSendTime.Value = Convert.ToInt32(xElement.Element("CovMaxSendTime")?.Value);

                if (xElement.Element("Commandable") != null)
                {
                    this.Commandable.Value = Convert.ToBoolean(xElement.Element("Commandable").Value);
                }
                else
                {
                    // Resources are commandable unless the configuration explicitly says
                    // otherwise.
                    this.Commandable.Value = true;
                }
            }
        }

        #endregion
    }
}
