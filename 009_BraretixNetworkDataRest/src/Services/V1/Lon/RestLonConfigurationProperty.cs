/*
 * Represents one LON configuration property described by a device-template XML node, holding its
 * type, format, flags and default value, and splitting its storage into one element per array
 * index. InitializeFromDeviceTemplate must run first, because it creates the element list that the
 * value, save, cancel, refresh and copy members delegate to. Single-value members use the first
 * element. Type details come from the property's own format, or, when the type is inherited, from
 * the format of the owning network variable. LinkedNci finds the matching network variable by
 * programmatic name.
 */
using Braretix.Network.Data.Lon;
using System;
using System.Collections.Generic;
using System.Linq;
using Braretix.Network.Data.Lon.Drf;
using Braretix.Shared.Xml;
using System.Xml;
using Braretix.Shared.Runtime;
using Braretix.Shared.Tools;

namespace Braretix.Network.Data.Rest.Services.V1.Lon
{
    public class RestLonConfigurationProperty : RestLonDataObject, IConfigurationProperty
    {
        #region Constructors
        public RestLonConfigurationProperty(INetworkObject owner) : base(owner) { }
        #endregion

        #region Member variables
        private string m_ProgrammaticName;
        private int m_TypeIndex;
        private FileScope m_TypeScope;
        private string m_DefaultFormatName;
        private ConfigurationPropertyFlags m_Flags;
        private bool m_IsNci;
        private List<IConfigurationPropertyElement> m_Elements;
        private TypeFormatInfo m_Format;
        private TypeFormatInfo m_Type;
        private int m_Length;
        private int m_MaxLength;
        private bool m_TypeInherited;
        private byte[] m_DefaultValue;
        // Related entities.
        private INetworkVariable m_LinkedNci;
        #endregion

        #region ILonDataObject implementation
        /// <inheritdoc/>
        public override string ProgrammaticName { get { return m_ProgrammaticName; } }
        /// <inheritdoc/>
        public override TypeFormatInfo Format
        {
            get
            {
                // An inherited type takes the owner's format directly, without caching it here.
                // Otherwise the format is built once from the stored type index and scope and then
                // converted to its default SI form.
                if (TypeInherited && Owner is INetworkVariable nv)
                    return nv.Format;
                if (m_Format == null)
                {
                    try
                    {
                        m_Format = new TypeFormatInfo(m_TypeIndex, m_TypeScope, LonService.ProgramId, TypeTreeSource.FullType);
                        m_Format.ChangeToDefaultSI();
                    }
                    catch (Exception ex)
                    {
                        // The error is logged and then rethrown to the caller.
                        ErrorManager.LogErrorBackgroundOnly(ex, $"The CP {Path} caused an exception when creating the format. The error was: ");
                        throw;
                    }
                }

                return m_Format;
            }
        }

        /// <inheritdoc/>
        public string DefaultFormatName { get { return m_DefaultFormatName; } }

		/// <inheritdoc/>
        public override TreeNodeBase RootFieldNode { get { return Elements[0].RootFieldNode; } }

		/// <inheritdoc/>
		public override bool RootFieldCreated { get { return Elements[0].RootFieldCreated; } }

		/// <inheritdoc/>
		public override object Value { get { return Elements[0].Value; } set { Elements[0].Value = value; } }

		/// <inheritdoc/>
		public override byte[] RawValue { get { return Elements[0].RawValue; } set { Elements[0].RawValue = value; } }

		/// <inheritdoc/>
		public ConfigurationPropertyFlags Flags { get { return m_Flags; } }

		/// <inheritdoc/>
		public FileScope TypeScope
		{
			get
			{
				if (TypeInherited && Format != null)
				{
					// When the type is inherited, scope, index and length are read from the
					// resolved format's root type node instead of the stored fields, and this cast
					// expects the type file to be a DrfFile.
					return ((DrfFile)Format.TypeRootNode.NodeInfo.TypeFile).Scope;
				}
				else
				{
					return m_TypeScope;
				}
			}
		}

		///<inheritdoc/>
		public override bool ReadOnly { get { return (Flags & ConfigurationPropertyFlags.IsReadOnly) == ConfigurationPropertyFlags.IsReadOnly; } }

		/// <inheritdoc/>
		public bool IsNci { get { return m_IsNci; } }

		/// <inheritdoc/>
		public int TypeIndex
		{
			get
			{
				if (TypeInherited && Format != null)
				{
					return Format.TypeRootNode.NodeInfo.TypeIndex;
				}
				else
				{
					return m_TypeIndex;
				}
			}
		}

		///<inheritdoc/>
		public override int MaxLength { get { return m_MaxLength; } }

		///<inheritdoc/>
		public override int Length
		{
			get
			{
				if (TypeInherited && Format != null)
				{
					return Format.TypeRootNode.NodeInfo.Size;
				}
				else
				{
					return m_Length;
				}
			}
		}

		///<inheritdoc/>
		public int MemoryOffset { get { return Elements[0].MemoryOffset; } }

		///<inheritdoc/>
		public bool TypeInherited { get { return m_TypeInherited; } }

		///<inheritdoc/>
		public byte[] DefaultValue { get { return m_DefaultValue; } }

		///<inheritdoc/>
		public INetworkVariable LinkedNci
		{
			get
			{
				if (!IsNci)
					return null;

				if (m_LinkedNci == null)
				{
					// Only a non-null result is cached, so the lookup is repeated on each read
					// until a match is found.
					m_LinkedNci = LonService.NetworkVariables.FirstOrDefault(nv => nv.ConfigurationPropertyName == ProgrammaticName);
				}

				return m_LinkedNci;
			}
		}
		#endregion

		#region IConfigurationProperty implementation
		/// <inheritdoc/>
		public List<IConfigurationPropertyElement> Elements { get { return m_Elements; } }
		#endregion

		#region Implementation
		/// <inheritdoc/>
		public void InitializeFromDeviceTemplate(XmlNode cpNode)
		{
			Name = XmlTools.GetAttributeValue("name", cpNode);

			m_ProgrammaticName = Name;
			// The flags are written in hexadecimal, so "1A" becomes 26.
			m_Flags = (ConfigurationPropertyFlags)Convert.ToInt32(XmlTools.GetAttributeValue("flags", cpNode), 16);

			// Create the format related info 
			m_DefaultFormatName = XmlTools.GetAttributeValue("fullTypeName", cpNode);
			// The stored index, scope and type are taken from the format built from the full type
			// name, which also primes the cached Format.
			m_Format = new TypeFormatInfo(m_DefaultFormatName, LonService.ProgramId);
			m_TypeIndex = m_Format.TypeRootNode.NodeInfo.TypeIndex;
			m_TypeScope = m_Format.Scope;
			m_Type = m_Format.Type;

			// Set the type information.
			m_IsNci = Convert.ToBoolean(XmlTools.GetAttributeValue("isNci", cpNode, false));
			m_Length = Convert.ToInt32(XmlTools.GetAttributeValue("length", cpNode));
			// MaxLength keeps this template length as the element stride, even if ChangeFormat
			// later updates m_Length.
			m_MaxLength = m_Length;
			m_TypeInherited = Convert.ToBoolean(XmlTools.GetAttributeValue("inherited", cpNode, false));

			// Create the elements if any.
			m_Elements = new List<IConfigurationPropertyElement>();
			var dimension = Convert.ToInt32(XmlTools.GetAttributeValue("dimension", cpNode, 1));
			var offset = Convert.ToInt32(XmlTools.GetAttributeValue("offset", cpNode));
			// Array properties get one element per index, spaced by MaxLength: dimension 3, offset
			// 10 and length 4 give elements at offsets 10, 14 and 18. A dimension of 1 or less
			// gives one element at the offset.
			if (dimension > 1)
			{
				for (int i = 0; i <= dimension - 1; i++)
				{
					var cpElement = new RestLonConfigurationPropertyElement(this, i, offset + i * m_MaxLength);
					m_Elements.Add(cpElement);
				}
			}
			else
			{
				var cpElement = new RestLonConfigurationPropertyElement(this, 0, offset);
				m_Elements.Add(cpElement);
			}

			// Get the default value if any.
			var defaultValue = XmlTools.GetAttributeValue("defaultValue", cpNode, string.Empty);
			// The default is left-padded to two characters per byte of Length, so "FF" with length
			// 2 becomes "00FF"; the empty check stays true only when the attribute is empty and
			// Length is zero.
			defaultValue = defaultValue.PadLeft(m_Length * 2, '0');
			if (!string.IsNullOrEmpty(defaultValue))
				m_DefaultValue = ArrayTools.ConvertStringToByteArray(defaultValue);
		}

		///<inheritdoc/>
		public override void ChangeFormat(TypeFormatInfo newFormat, bool permanent = false)
		{
			// Cannot change to a format with a different size.
			if (newFormat != null)
			{
				// A non-null format whose root node is missing, or whose size differs from Length,
				// is ignored without notice. Null is always accepted and clears the cached format,
				// so the Format getter rebuilds it from the stored type.
				if (newFormat.TypeRootNode == null || newFormat.TypeRootNode.NodeInfo.Size != Length)
					return;
			}

			m_Format = newFormat;
			if (m_Format != null)
			{
				m_Length = m_Format.TypeRootNode.NodeInfo.Size;
			}

			// Change the element format without changing their length.
			foreach (var element in Elements)
			{
				// Elements whose format differs from the new one are reset rather than given it,
				// which keeps their own lengths.
				if (element.Format != newFormat)
					element.ResetFormat();
			}

		}

		///<inheritdoc/>
		public override void ResetFormat()
		{
			// Passing null makes the next Format read rebuild the default format from the stored
			// type index and scope, unless the type is inherited.
			ChangeFormat(null);
		}

		///<inheritdoc/>
		public override void Save(bool force)
		{
			foreach (var e in Elements)
				e.Save(force);
		}

		///<inheritdoc/>
		public override void Cancel()
		{
			foreach (var e in Elements)
				e.Cancel();
		}

		///<inheritdoc/>
		public override bool HasValueChanged()
		{
			foreach (var e in Elements)
				if (e.HasValueChanged())
					return true;

			return false;
		}

		///<inheritdoc/>
		public override void Refresh()
		{
			// The parameterless refresh always forces a read from the device.
			Refresh(true);
		}

		///<inheritdoc/>
		public void Refresh(bool forceReadFromDevice)
		{
			// The cast throws if the list holds any other element type;
			// InitializeFromDeviceTemplate only adds RestLonConfigurationPropertyElement.
			foreach (RestLonConfigurationPropertyElement e in Elements)
				e.Refresh(forceReadFromDevice);
		}

		///<inheritdoc/>
		public override void CopyTo(ILonDataObject obj, DataEntityCopyOptions options)
		{
			var cp = obj as IConfigurationProperty;
			if (cp == null)
				return;

			// Elements are copied pairwise by index, up to the shorter of the two lists, and a
			// target that is not a configuration property is ignored.
			for (int i = 0; i <= Elements.Count - 1; i++)
			{
				if ((cp.Elements.Count <= i))
					break;
				Elements[i].CopyTo(cp.Elements[i], options);
			}
		}
		#endregion
	}
}
