/*
 * Models one element of a configuration property whose bytes sit at a memory offset and are read
 * and written with REST requests sent through the owning device's LON service. A typed field tree
 * is built on first use from the effective format, which is a per-element override or else the
 * owning property's format. Value and RawValue both go through that tree. Refresh pulls bytes from
 * the server and records them as the saved baseline, and Save pushes the tree's bytes back when
 * they changed or when forced. A format change rebuilds the tree and, for writable elements,
 * carries the old initial and current bytes over, resized to the new size.
 */
using System;
using Braretix.Network.Data.Lon;
using Braretix.Network.Data.Lon.Drf;
using Braretix.Network.Data.Rest.Requests.V1.Lon;
using Braretix.Shared.Properties;

namespace Braretix.Network.Data.Rest.Services.V1.Lon
{
    public class RestLonConfigurationPropertyElement : RestLonDataObject, IConfigurationPropertyElement
    {
        private int m_Index;
        private byte[] m_RawValue;
        private int m_MemoryOffset;
        /// <summary>
        /// Per-element format override; null means Format falls back to the owning property's
        /// format.
        /// </summary>
        private TypeFormatInfo m_Format;
        /// <summary>
        /// Built lazily by CreateRootFieldNode; while null, RootFieldCreated, HasValueChanged, Save
        /// and Cancel treat the element as never read or edited.
        /// </summary>
        private TreeNodeBase m_RootField;
        public override string ProgrammaticName => ((ILonObject)ConfigurationProperty).ProgrammaticName;

        /// <summary>
        /// Looked up in the owning property's Elements list on every access rather than taken from
        /// m_Index.
        /// </summary>
        public int Index => ConfigurationProperty.Elements.IndexOf(this);

        public override TypeFormatInfo Format {
            get {
                if (m_Format == null) {
                    return ((ILonDataObject)ConfigurationProperty).Format;
                }
                return m_Format;
            }
        }

        public int MemoryOffset => m_MemoryOffset;
        
        /// <summary>
        /// Reading Value or RawValue goes through here, so the first access builds the tree and
        /// raises RootFieldNodeChanged.
        /// </summary>
        public override TreeNodeBase RootFieldNode {
            get {
                if (m_RootField == null) {
                    CreateRootFieldNode();
                }
                return m_RootField;
            }
        }

        public override bool RootFieldCreated => m_RootField != null;

        public override object Value {
            get {
                return RootFieldNode.Value;
            }
            set {
                RootFieldNode.Value = value;
            }
        }
        
        public override byte[] RawValue {
            get {
                return RootFieldNode.RawValue;
            }
            set {
                // Input longer than the node keeps its trailing bytes: with a node size of 2 and
                // input {0x01,0x02,0x03}, the copy starts at index 1 and stores {0x02,0x03}. Null
                // or shorter input is passed to the node unchanged.
                if (value != null && value.Length > RootFieldNode.NodeInfo.Size) {
                    byte[] tempRawValue = new byte[RootFieldNode.NodeInfo.Size];
                    Array.Copy(value, value.Length - tempRawValue.Length, tempRawValue, 0, tempRawValue.Length);
                    RootFieldNode.RawValue = tempRawValue;
                }
                else {
                    RootFieldNode.RawValue = value;
                }
            }
        }
        
        public IConfigurationProperty ConfigurationProperty => (IConfigurationProperty)base.Owner;

        public override bool ReadOnly => ((ILonDataObject)ConfigurationProperty).ReadOnly;

        public override int MaxLength => ((ILonDataObject)ConfigurationProperty).MaxLength;

        public override int Length => ((ILonDataObject)ConfigurationProperty).Length;

        public bool UseLeftBytePadding => false;

        public byte[] DefaultValue {
            get {
                if (ConfigurationProperty != null) {
                    return ConfigurationProperty.DefaultValue;
                }
                return null;
            }
        }

        public RestLonConfigurationPropertyElement(RestLonConfigurationProperty owner, int index, int memoryOffset) : base(owner)
        {
            m_Index = index;
            m_MemoryOffset = memoryOffset;
        }

        /// <summary>
        /// Reads this element's bytes by memory offset; forceReadFromDevice is passed through as
        /// the request's FromDevice flag.
        /// </summary>
        protected byte[] GetRawValueFromServer(bool forceReadFromDevice)
        {
            RestReadConfigurationPropertyValueRequest request = new RestReadConfigurationPropertyValueRequest();
            request.MemoryOffset = MemoryOffset;
            request.FromDevice = forceReadFromDevice;

            return LonService.SendRequest(request).RawBytes;
        }

        /// <summary>
        /// Sends the tree's current raw bytes, so the tree must already exist; Save only calls this
        /// when RootFieldCreated is true.
        /// </summary>
        private void SendRawValueToServer()
        {
            RestWriteConfigurationPropertyValueRequest request = new RestWriteConfigurationPropertyValueRequest();
            request.MemoryOffset = MemoryOffset;
            request.Data = RootFieldNode.RawValue;
            LonService.SendRequest(request);
        }

        internal void FastSetRawValue(byte[] value)
        {
            // For internal use only
            RawValue = value;
        }

        /// <summary>
        /// Without a tree nothing was read or edited, so nothing is sent even when force is true.
        /// After a send, RawValueHolder.Save makes the sent bytes the baseline, so HasValueChanged
        /// reports false until the next edit.
        /// </summary>
        public override void Save(bool force)
        {
            if (RootFieldCreated)
            {
                if (force || HasValueChanged())
                {
                    SendRawValueToServer();
                    RootFieldNode.RawValueHolder.Save();
                }
            }
        }

        public override void ChangeFormat(TypeFormatInfo newFormat, bool permanent)
        {
            if (newFormat != null)
            {
                // A non-null format is ignored without error unless it has a type root node whose
                // size equals Length. Null is always accepted and clears the override.
                if (newFormat.TypeRootNode == null || newFormat.TypeRootNode.NodeInfo.Size != Length)
                {
                    return;
                }
            }

            // With a null newFormat, Format falls back to the property's format, so the comparison
            // is made against the effective format. The tree is rebuilt only when the format
            // actually differs.
            if (Format != newFormat)
            {
                m_Format = newFormat;
                ResetRootField();
            }
        }

        public override void ResetFormat()
        {
            ChangeFormat(null);
        }

        /// <summary>
        /// For a type-inherited property owned by a network variable, the element first adopts the
        /// variable's format. On first creation m_RootField is still null, so ChangeFormat only
        /// stores the format, because ResetRootField returns early.
        /// </summary>
        protected void CreateRootFieldNode()
        {
            if (ConfigurationProperty.TypeInherited)
            {
                if (ConfigurationProperty.Owner is INetworkVariable)
                {
                    INetworkVariable nv = (INetworkVariable)ConfigurationProperty.Owner;

                    if (Format.Type != nv.Format.Type)
                    {
                        ChangeFormat(nv.Format, true);
                    }
                }
            }

            // When DrfManager has no tree for the format, an UnknownTreeNode is used instead;
            // Refresh later sizes it to the bytes it reads.
            m_RootField = DrfManager.GetTypeTreeRootNode(Format);

            if (m_RootField == null)
            {
                m_RootField = new UnknownTreeNode(null);
            }

            // Perform init
            m_RootField.SetOwnerEntity(this);

            // Perform final init
            m_Format = Format;

            // Call event
            OnRootFieldNodeChanged(EventArgs.Empty);
        }

        /// <summary>
        /// Does nothing until a tree exists, so a format change before first use only stores the
        /// format. Otherwise the old tree is kept so its bytes can be moved to the new one.
        /// </summary>
        protected void ResetRootField()
        {
            if (m_RootField == null)
            {
                return;
            }

            // Save old root field
            TreeNodeBase oldRootField = m_RootField;

            // Create new root field
            CreateRootFieldNode();

            // Reset data
            if (!ReadOnly)
            {
                byte[] initialRawValue = null;
                byte[] currentRawValue = null;

                // Captured before the old tree is replaced, because only the old holder knows
                // whether there were unsaved edits.
                bool hasChanged = oldRootField.RawValueHolder.HasChanged();

                // UseLeftBytePadding returns false here, so the else branch is the one that runs.
                if (UseLeftBytePadding)
                {
                    initialRawValue = RawValueHolder.GetRawValueOfSize(oldRootField.RawValueHolder.InitialRawValue, m_RootField.NodeInfo.Size, true, m_RootField.NodeInfo.Signed);
                    currentRawValue = RawValueHolder.GetRawValueOfSize(oldRootField.RawValueHolder.RawValue, m_RootField.NodeInfo.Size, true, m_RootField.NodeInfo.Signed);
                }
                else
                {
                    // Both the saved and the current bytes are resized by GetRawValueOfSize to the
                    // new node's size.
                    initialRawValue = RawValueHolder.GetRawValueOfSize(oldRootField.RawValueHolder.InitialRawValue, m_RootField.NodeInfo.Size);
                    currentRawValue = RawValueHolder.GetRawValueOfSize(oldRootField.RawValueHolder.RawValue, m_RootField.NodeInfo.Size);
                }

                // A missing initial value becomes an empty array before it is set as the new
                // baseline.
                if (initialRawValue == null)
                {
                    initialRawValue = new byte[0];
                }

                // The old initial bytes are set first. If the old tree had unsaved edits, the old
                // current bytes are then applied on top and ValueChanged is raised, so pending
                // edits survive the format change.
                RootFieldNode.InternalSetRawValue(initialRawValue, true, false);

                if (hasChanged)
                {
                    RootFieldNode.InternalSetRawValue(currentRawValue, false, false);
                    OnValueChanged(EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// The parameterless form always asks for a device read.
        /// </summary>
        public sealed override void Refresh()
        {
            Refresh(true);
        }

        public void Refresh(bool forceReadFromDevice)
        {
            byte[] newRawValue = null;

            newRawValue = GetRawValueFromServer(forceReadFromDevice);

            // Checked before RootFieldNode is touched, because touching it creates the tree. On a
            // first load the read bytes are saved and announced even if they match.
            bool containsInitialValue = !RootFieldCreated;
            
            // An unknown-type node takes its size from the data received; for example, 5 bytes
            // read gives size 5.
            if (RootFieldNode is UnknownTreeNode)
            {
                ((UnknownTreeNode)RootFieldNode).SetSize(newRawValue.Length);
            }
            
            RootFieldNode.InternalSetRawValue(newRawValue, false, false);

            // Saving makes the bytes just read the baseline, so they do not count as a pending
            // edit.
            if (containsInitialValue || RootFieldNode.RawValueHolder.HasChanged())
            {
                RootFieldNode.RawValueHolder.Save();
                OnValueChanged(EventArgs.Empty);
            }
        }

        public override void Cancel()
        {
            if (RootFieldCreated)
            {
                RootFieldNode.Cancel();
            }
        }

        /// <summary>
        /// Uses the field directly so that this question never builds a tree.
        /// </summary>
        public override bool HasValueChanged()
        {
            if (m_RootField == null)
            {
                return false;
            }

            return RootFieldNode.RawValueHolder.HasChanged();
        }

        /// <summary>
        /// Runs in this order: format, limits, optional refresh of this source element, value, then
        /// save on the target. Targets that are not configuration property elements are ignored.
        /// RawFormat wins over CopyFormat, and Value wins over RawValue.
        /// </summary>
        public override void CopyTo(ILonDataObject obj, DataEntityCopyOptions options)
        {
            // Cast
            IConfigurationPropertyElement configurationPropertyElement = obj as IConfigurationPropertyElement;

            // Check
            if (configurationPropertyElement == null)
            {
                return;
            }

            // Options
            if (options.HasFlag(DataEntityCopyOptions.RawFormat))
            {
                configurationPropertyElement.ChangeFormat(Format, false);
            }
            else if (options.HasFlag(DataEntityCopyOptions.CopyFormat))
            {
                configurationPropertyElement.ChangeFormat(Format, true);
            }

            if (options.HasFlag(DataEntityCopyOptions.CopyRootFieldLimits))
            {
                if (configurationPropertyElement.RootFieldCreated)
                {
                    // The target's custom limits are cleared rather than replaced, and only if its
                    // tree already exists.
                    configurationPropertyElement.RootFieldNode.ClearCustomLimits(true);
                }
            }

            if (options.HasFlag(DataEntityCopyOptions.Refresh))
            {
                Refresh();
            }

            if (options.HasFlag(DataEntityCopyOptions.Value))
            {
                configurationPropertyElement.Value = Value;
            }
            else if (options.HasFlag(DataEntityCopyOptions.RawValue))
            {
                configurationPropertyElement.RawValue = RawValue;
            }

            if (options.HasFlag(DataEntityCopyOptions.Save))
            {
                configurationPropertyElement.Save();
            }
        }

        /// <summary>
        /// Read-only elements are left unchanged. The default goes through the RawValue setter, so
        /// a longer default is cut down to its trailing bytes.
        /// </summary>
        public virtual void ResetToDefaultValue()
        {
            if (!ReadOnly)
            {
                RawValue = DefaultValue;
            }
        }
    }
}
