/*
 * Abstract resource that registers two integer output properties and a float Position in its
 * property table, then fills the two integers from the Configuration element of an XML document.
 * The typed getters cast table entries looked up by key, so they only work after
 * InitializeProperties has added those keys.
 */
using Braretix.Shared.Properties;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.Common.HW
{
    public abstract class BaseFloatingOutputResource : Resource
    {
        public GenericProperty<int> CloseOutput
        {
            get
            {
                return (GenericProperty<int>)this.Properties["CloseOutput"];
            }
        }
        public GenericProperty<int> OpenOutput
        {
            get
            {
                return (GenericProperty<int>)this.Properties["OpenOutput"];
            }
        }
        public GenericProperty<float> Position
        {
            get
            {
                return (GenericProperty<float>)this.Properties["Position"];
            }
        }

        public BaseFloatingOutputResource(ResourceManager manager)
            : base(manager)
        {
        }
        protected override void InitializeProperties()
        {
            base.InitializeProperties();
            this.AddProperty(new GenericProperty<int>(this, "CloseOutput"));
            this.AddProperty(new GenericProperty<int>(this, "OpenOutput"));
            this.AddProperty(new GenericProperty<float>(this, "Position"));
        }

        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);
            // If the Configuration element or either child is missing, the null-conditional chain
            // yields null and int.Parse throws, so both elements must be present.
            this.CloseOutput.Value = int.Parse(document.Root.Element("Configuration")?.Element("CloseOutput")?.Value);
            this.OpenOutput.Value = int.Parse(document.Root.Element("Configuration")?.Element("OpenOutput")?.Value);
        }
    }
}
