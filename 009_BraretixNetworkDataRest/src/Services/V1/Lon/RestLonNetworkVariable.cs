/*
 * Loads a network variable's description once from a device template node, then reads and writes
 * its value through REST requests that carry its index and go through the owning service. The root
 * field node is built lazily from the current format and holds the raw bytes together with a
 * holder that tracks changes against the last saved state. Refresh fills the node from the
 * controller, Save writes it back, and ChangeFormat drops it so the next access rebuilds it. Type
 * changes, renames and link reading throw NotSupportedException.
 */
using System;
using System.Xml;
using Braretix.Network.Data.Lon;
using Braretix.Network.Data.Lon.Drf;
using Braretix.Network.Data.Rest.Requests.V1.Lon;
using Braretix.Shared.Xml;

namespace Braretix.Network.Data.Rest.Services.V1.Lon
{
    /// <summary>
    /// A LON network variable described by the device template; its value is read and written
    /// through the controller's REST API by its index.
    /// </summary>
    public class RestLonNetworkVariable : RestLonDataObject, INetworkVariable, IXmlTemplateLoadable
    {
        private string m_ProgrammaticName;
        private string m_ConfigurationPropertyName;
        private int m_Index;
        private NetworkVariableDirection m_Direction;
        private int m_Length;
        private int m_MaxLength;
        private TypeFormatInfo m_DefaultFormat;
        private TypeFormatInfo m_Format;
        private TreeNodeBase m_RootField;

        public override string ProgrammaticName => m_ProgrammaticName;

        public string ConfigurationPropertyName => m_ConfigurationPropertyName;

        public int Index => m_Index;

        /// <summary>
        /// A format set by ChangeFormat wins; when it is null, the template's default applies, so
        /// ResetFormat restores the template type.
        /// </summary>
        public override TypeFormatInfo Format => m_Format ?? m_DefaultFormat;

        public TypeFormatInfo Type => Format?.Type;

        public NetworkVariableDirection Direction => m_Direction;

        public override TreeNodeBase RootFieldNode {
            get {
                if (m_RootField == null) {
                    // When DrfManager has no type tree for the format, an UnknownTreeNode stands
                    // in and Refresh sizes it from the bytes read. The owner and the change event
                    // are set once per build.
                    m_RootField = DrfManager.GetTypeTreeRootNode(Format) ?? new UnknownTreeNode(null);
                    m_RootField.SetOwnerEntity((ILonDataObject)this);
                    OnRootFieldNodeChanged(EventArgs.Empty);
                }
                return m_RootField;
            }
        }

        /// <summary>
        /// This tests the field directly, so callers can check for a node without building it and
        /// raising the change event.
        /// </summary>
        public override bool RootFieldCreated => m_RootField != null;

        public override object Value { get { return RootFieldNode.Value; } set { RootFieldNode.Value = value; } }

        public override byte[] RawValue { get { return RootFieldNode.RawValue; } set { RootFieldNode.RawValue = value; } }

        /// <summary>
        /// Output variables are read-only.
        /// </summary>
        public override bool ReadOnly => m_Direction == NetworkVariableDirection.Output;

        public override int MaxLength => m_MaxLength;

        public override int Length => m_Length;

        public RestLonNetworkVariable(INetworkObject owner) : base(owner)
        {
        }

        public void InitializeFromDeviceTemplate(XmlNode nvNode)
        {
            Name = XmlTools.GetAttributeValue("name", nvNode);
            m_ProgrammaticName = Name;
            m_ConfigurationPropertyName = XmlTools.GetAttributeValue("cpName", nvNode, string.Empty);
            m_Index = Convert.ToInt32(XmlTools.GetAttributeValue("index", nvNode));
            // The direction defaults to Input when absent and is parsed ignoring case.
            m_Direction = (NetworkVariableDirection)Enum.Parse(typeof(NetworkVariableDirection), XmlTools.GetAttributeValue("direction", nvNode, "Input"), true);
            m_Length = Convert.ToInt32(XmlTools.GetAttributeValue("length", nvNode));
            // The maximum length falls back to the declared length.
            m_MaxLength = Convert.ToInt32(XmlTools.GetAttributeValue("maxLength", nvNode, m_Length));

            // An NCI without a type of its own takes its configuration property's type.
            var formatName = XmlTools.GetAttributeValue("fullTypeName", nvNode);
            if (string.IsNullOrEmpty(formatName) && Convert.ToBoolean(XmlTools.GetAttributeValue("isNci", nvNode, false)))
                formatName = XmlTools.GetAttributeValue("cpFullTypeName", nvNode);
            m_DefaultFormat = new TypeFormatInfo(formatName, LonService.ProgramId);
        }

        public override void Refresh()
        {
            var request = new RestReadNetworkVariableValueRequest();
            request.Index = Index;
            byte[] newRawValue = LonService.SendRequest(request).RawBytes;

            // This must be captured before RootFieldNode is touched, because that access builds
            // the node. A freshly built node counts as holding the initial value, so the first
            // read is saved and reported even when the holder sees no change.
            bool containsInitialValue = !RootFieldCreated;
            if (RootFieldNode is UnknownTreeNode)
                ((UnknownTreeNode)RootFieldNode).SetSize(newRawValue.Length);
            RootFieldNode.InternalSetRawValue(newRawValue, false, false);

            // The value read becomes the saved state.
            if (containsInitialValue || RootFieldNode.RawValueHolder.HasChanged())
            {
                RootFieldNode.RawValueHolder.Save();
                OnValueChanged(EventArgs.Empty);
            }
        }

        public override void Save(bool force)
        {
            // Nothing is written when the node was never built, since no value can have been
            // edited. Force writes an unchanged value too. The holder is saved after the write, so
            // HasValueChanged then returns false.
            if (RootFieldCreated && (force || HasValueChanged()))
            {
                var request = new RestWriteNetworkVariableValueRequest();
                request.Index = Index;
                request.Data = RootFieldNode.RawValue;
                LonService.SendRequest(request);
                RootFieldNode.RawValueHolder.Save();
            }
        }

        public override void Cancel()
        {
            if (RootFieldCreated)
                RootFieldNode.Cancel();
        }

        public override bool HasValueChanged()
        {
            // This uses the field rather than RootFieldNode so the check never builds a node.
            return m_RootField != null && m_RootField.RawValueHolder.HasChanged();
        }

        /// <summary>
        /// A format of another size is refused; the value is read again in the new format on the
        /// next access.
        /// </summary>
        public override void ChangeFormat(TypeFormatInfo newFormat, bool permanent)
        {
            // Example: with Length 4, a format whose type root node has size 2 returns silently
            // and leaves the format unchanged. A format without a type root node is refused the
            // same way, and null always passes, which resets to the default.
            if (newFormat != null && (newFormat.TypeRootNode == null || newFormat.TypeRootNode.NodeInfo.Size != Length))
                return;

            m_Format = newFormat;
            // Dropping the node discards any unsaved edits; the next access rebuilds it in the new
            // format.
            m_RootField = null;
            OnRootFieldNodeChanged(EventArgs.Empty);
        }

        public override void ResetFormat()
        {
            ChangeFormat(null);
        }

        public override void CopyTo(ILonDataObject obj, DataEntityCopyOptions options)
        {
            // ChangeFormat wins over ChangeFormatPermanent when both are set. The format is
            // changed before limits are reset and the value is copied, so the value lands in the
            // target's new format.
            if (options.HasFlag(DataEntityCopyOptions.ChangeFormat))
                obj.ChangeFormat(Format, false);
            else if (options.HasFlag(DataEntityCopyOptions.ChangeFormatPermanent))
                obj.ChangeFormat(Format, true);

            if (options.HasFlag(DataEntityCopyOptions.ResetCustomLimits) && obj.RootFieldCreated)
                obj.RootFieldNode.ClearCustomLimits(true);

            // The source is refreshed before copying so the copy carries the controller's current
            // value.
            if (options.HasFlag(DataEntityCopyOptions.RefreshSourceValueBefore))
                Refresh();

            // CopyValue wins over CopyRawValue.
            if (options.HasFlag(DataEntityCopyOptions.CopyValue))
                obj.Value = Value;
            else if (options.HasFlag(DataEntityCopyOptions.CopyRawValue))
                obj.RawValue = RawValue;

            if (options.HasFlag(DataEntityCopyOptions.SaveAfter))
                obj.Save();
        }

        /// <summary>
        /// The type comes from the device template; there is nothing to read again.
        /// </summary>
        public void RefreshType()
        {
        }

        public void ChangeType(TypeFormatInfo newType)
        {
            // Both overloads end in the throwing one.
            ChangeType(newType, false);
        }

        public void ChangeType(TypeFormatInfo newType, bool writeSIData)
        {
            throw new NotSupportedException("The type of a network variable cannot be changed through the REST API.");
        }

        public void Rename(string name)
        {
            Rename(name, false);
        }

        public void Rename(string name, bool force)
        {
            throw new NotSupportedException("A network variable cannot be renamed through the REST API.");
        }

        public NetworkVariableLinkCollection GetHubList(bool allowDuplicateSubnetNodeId)
        {
            throw new NotSupportedException("The links of a network variable cannot be read through the REST API.");
        }
    }
}
