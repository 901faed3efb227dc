using Braretix.Emulator.Device.Configuration.Common.IO;
using Braretix.Emulator.Device.Model;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace Braretix.Emulator.Device.Configuration.Common.Extensions
{
    /// <summary>
    /// Base class for all generic extension (generic output and generic input).
    /// </summary>
    public abstract class BaseGenericExtensionInputResource : Resource
    {
        /// <summary>
        /// Resource indexes of the generic extension output resources
        /// </summary>
        private List<int> OutputResourceIndexes { get { return m_OutputResourceIndexes; } }

        // The private storage field for property
        private List<int> m_OutputResourceIndexes = new List<int>();

        /// <summary>
        /// Creator of GenericExtensionOutputResource.
        /// </summary>
        /// <param name="node"></param>
        /// <returns></returns>
        protected abstract BaseGenericExtensionOutputResource CreateGenericExtensionOutputResource(XmlNode node);

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseGenericExtensionInputResource"/> class.
        /// Call the parent class.
        /// </summary>
        /// <param name="manager">The manager.</param>
        public BaseGenericExtensionInputResource(ResourceManager manager)
            :base(manager)
        {

        }

        /// <summary>
        /// When the GenericExtension is deleted, we take care of removing all the resources created.
        /// </summary>
        protected override void OnDeleted()
        {
            RemoveGenericExtensionOutputResources();
        }

        /// <summary>
        /// Update the configuration of the resource from Xdocument element.
        /// Update base.
        /// RemoveGenericExtensionOutputResources.
        /// Find the element GenericExtension and go through all its child element Point to add new values
        /// </summary>
        /// <param name="document">The document.</param>
        protected override void UpdateConfiguration(XDocument document)
        {
            base.UpdateConfiguration(document);
            // Previously created outputs are removed first so that a reload does not leave stale
            // points registered with the manager.
            RemoveGenericExtensionOutputResources();

            // Only the Points under GenericExtension/Configuration are read; without them the
            // extension ends up with no output resources.
            var elementGenericExtesionConfigurationPoints = document.Element("GenericExtension")?.Element("Configuration")?.Element("Points");

            if (elementGenericExtesionConfigurationPoints != null)
            {
                var points = new XmlDocument();
                // The XElement is copied into an XmlDocument because the output resource
                // constructor takes an XmlNode.
                points.LoadXml(elementGenericExtesionConfigurationPoints.ToString());

                foreach (XmlNode pointNode in points.SelectNodes("Points/Point"))
                {
                    AddGenericExtensionOutputResource(CreateGenericExtensionOutputResource(pointNode));
                }
            }
        }

        /// <summary>
        /// Removes all resources associated with a generic extension output resources.
        /// Does a for each on the list containing all the indexes of all the resources created, then remove them 1 by 1.
        /// Clear the list afterwards.
        /// </summary>
        private void RemoveGenericExtensionOutputResources()
        {
            // Each tracked index is looked up and removed from the manager, then the list is
            // emptied so the same indexes are not removed twice.
            foreach (int index in OutputResourceIndexes)
            {
                BaseGenericExtensionOutputResource res = Manager.GetResource<BaseGenericExtensionOutputResource>(index);
                Manager.RemoveResource(res);
            }
            OutputResourceIndexes.Clear();
        }

        /// <summary>
        /// Adds the generic extension output resource if it doesn't already exists
        /// Resource removed(if existing) and index removed.
        /// Add the index to the list and then add the resource.
        /// </summary>
        /// <param name="resource">The resource.</param>
        private void AddGenericExtensionOutputResource(BaseGenericExtensionOutputResource resource)
        {
            // A point whose index is already tracked replaces the earlier resource, so duplicate
            // indexes in the XML keep only the last one.
            if (OutputResourceIndexes.Contains(resource.Index))
            {
                var existedResource = Manager.GetResource<BaseGenericExtensionOutputResource>(resource.Index);
                Manager.RemoveResource(existedResource);
                OutputResourceIndexes.Remove(resource.Index);
            }

            OutputResourceIndexes.Add(resource.Index);
            Manager.AddResource(resource);
        }
    }
}
