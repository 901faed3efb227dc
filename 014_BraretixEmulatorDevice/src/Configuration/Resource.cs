/*
 * Base for resources loaded from XML configuration files. Create picks the concrete type by the
 * root element name through the manager's ConfigurationBacnetResourceMapping, builds it with the
 * manager as the constructor argument, and lets OnCreate apply the document.
 * UpdateConfiguration(uint) later reloads Filename from disk and records the CRC. Delete detaches
 * the resource from its manager.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using System.ComponentModel;
using Braretix.Shared.Properties;
using Braretix.Emulator.Device.Configuration.Common.Extensions;

namespace Braretix.Emulator.Device.Configuration
{
	[DefaultXmlElementPath("Configuration")]
	public abstract class Resource : Braretix.Shared.Properties.Component
	{
		#region Public properties

		public ResourceManager Manager { get; private set; }
		public int Index { get; private set; }

		public string Filename { get; private set; }

		public uint FileCrc { get; private set; }

		public bool IsConfigured { get; private set; }

		#endregion

		#region Ctor, Dtor

		public Resource(ResourceManager manager)
		{
			Manager = manager;
		}

		public Resource (ResourceManager manager, int index)
		{
			Manager = manager;
			Index = index;
		}

		#endregion

		#region Static methods

		internal static Resource Create(ResourceManager resourceManager, string filename)
		{
			XDocument document = XDocument.Load(filename);

			string rootType = document.Root.Name?.ToString();

			if (!resourceManager.ConfigurationBacnetResourceMapping.ContainsKey(rootType))
			{
				return null;
			}

			// The mapped type needs a constructor taking a ResourceManager alone, or Activator
			// throws.
			Resource resource = Activator.CreateInstance(resourceManager.ConfigurationBacnetResourceMapping[rootType], resourceManager) as Resource;
			if (resource == null)
			{
				return null;
			}

			int? index = (int?)(document.Root.Element("Configuration")?.Element("ResourceNumber"));

			if (index != null)
			{
				// ResourceNumber is one-based. For example, 3 gives Index 2, and without the
				// element Index stays 0.
				resource.Index = (int)index - 1;
			}

			resource.Filename = filename;

			resource.OnCreate(document);

			return resource;
		}

		#endregion

		#region Methods

		protected virtual void OnCreate(XDocument document)
		{
			UpdateConfiguration(document);
		}

		public void UpdateConfiguration(uint fileCrc)
		{
			// IsConfigured becomes true only at the end, so it stays false if loading or either
			// hook throws.
			IsConfigured = false;

			FileCrc = fileCrc;
			LoggingProvider.Resource.Debug($"Resource {Name} filename CRC is {FileCrc}");

			LoggingProvider.Resource.Debug("Updating resource configuration from " + Filename);

			XDocument document = XDocument.Load(Filename);

			UpdateConfiguration(document);

			OnResourceConfigured();
			IsConfigured = true;
		}

		protected virtual void OnResourceConfigured()
		{
		}

		protected virtual void UpdateConfiguration(XDocument document)
		{
			LoggingProvider.Resource.Debug("Updating resource configuration using xml document " + Filename);
		}

		public void Delete()
		{
			if (Manager != null)
			{
				Manager.RemoveResource(this);

				try
				{
					OnDeleted();
				}
				catch (Exception ex)
				{
					LoggingProvider.Resource.Error("An error occurs while deleting resource " + Filename, ex);
				}
				finally
				{
					// Clearing Manager in finally makes any later Delete call do nothing, even
					// when OnDeleted threw.
					Manager = null;
				}
			}
		}

		protected virtual void OnDeleted()
		{
		}

		#endregion
	}
}
