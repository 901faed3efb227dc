/*
 * Base class for LON data objects in the REST service. It declares the typed-value members that
 * subclasses build around a field tree. It also supplies shared plumbing: finding the device's
 * RestLonService, walking owners up to the enclosing LonMark object, raising ValueChanged and
 * RootFieldNodeChanged, and routing convenience overloads to the abstract ones. Copying in either
 * direction runs the source's CopyTo with the target as its argument.
 */
using System;
using Braretix.Network.Data.Lon;
using Braretix.Network.Data.Lon.Drf;
using Braretix.Shared.Tools;
using Braretix.Shared.Xml;

namespace Braretix.Network.Data.Rest.Services.V1.Lon
{
    public abstract class RestLonDataObject : DynamicNetworkObject, ILonDataObject
    {
        public abstract string ProgrammaticName { get; }

        public abstract TypeFormatInfo Format { get; }

        public abstract object Value { get; set; }

        public abstract byte[] RawValue { get; set; }

        public abstract TreeNodeBase RootFieldNode { get; }

        public abstract bool RootFieldCreated { get; }

        public abstract bool ReadOnly { get; }

        public abstract int MaxLength { get; }

        public abstract int Length { get; }

        /// <summary>
        /// Resolved on every access by finding the owning IDevice and asking it for the service;
        /// the result is not cached.
        /// </summary>
        public RestLonService LonService {
            get {
                return GetOwnerOfType<IDevice>().GetService<RestLonService>();
            }
        }

        /// <summary>
        /// Starts from the direct owner, not from this object, and climbs Owner links until it
        /// reaches an ILonMarkObject. It returns null once the chain runs out.
        /// </summary>
        public ILonMarkObject LonMarkObject {
            get {
                INetworkObject owner = Owner;

                while (owner != null && !(owner is ILonMarkObject))
                {
                    owner = owner.Owner;
                }

                if (owner is ILonMarkObject)
                {
                    return (ILonMarkObject)owner;
                }
                return null;
            }
        }

        public event ILonDataObject.RootFieldNodeChangedEventHandler RootFieldNodeChanged;

        public event ILonDataObject.ValueChangedEventHandler ValueChanged;
        
        public RestLonDataObject(INetworkObject owner) : base(owner)
        {
            
        }

        /// <summary>
        /// Public entry point so outside code can raise ValueChanged, because OnValueChanged is
        /// protected.
        /// </summary>
        public void NotifyValueChanged(EventArgs e)
        {
            OnValueChanged(e);
        }

        protected virtual void OnValueChanged(EventArgs e)
        {
            if (ValueChanged != null)
            {
                ValueChanged(this, e);
            }
        }

        protected virtual void OnRootFieldNodeChanged(EventArgs e)
        {
            if (RootFieldNodeChanged != null)
            {
                RootFieldNodeChanged(this, e);
            }
        }

        /// <summary>
        /// Goes through RootFieldNode, so in subclasses that build the tree lazily this call can
        /// create it.
        /// </summary>
        public TreeNodeBase GetField(string path)
        {
            return RootFieldNode.GetNodeFromPath(path);
        }

        public abstract void ChangeFormat(TypeFormatInfo newFormat, bool permanent);

        /// <summary>
        /// Convenience overload that passes permanent as false.
        /// </summary>
        public void ChangeFormat(TypeFormatInfo newFormat)
        {
            ChangeFormat(newFormat, false);
        }

        public abstract void ResetFormat();

        public virtual void Save() { Save(false); }

        public abstract void Save(bool force);

        public abstract void Cancel();

        public abstract void Refresh();

        /// <summary>
        /// Default copy: raw format, cleared custom limits on the target, raw bytes, then save; no
        /// refresh of the source.
        /// </summary>
        public virtual void CopyTo(ILonDataObject obj) { CopyTo(obj, DataEntityCopyOptions.RawFormat | DataEntityCopyOptions.RawValue | DataEntityCopyOptions.Save | DataEntityCopyOptions.CopyRootFieldLimits); }

        public abstract void CopyTo(ILonDataObject obj, DataEntityCopyOptions options);

        public virtual void CopyFrom(ILonDataObject obj) { CopyFrom(obj, DataEntityCopyOptions.RawFormat | DataEntityCopyOptions.RawValue | DataEntityCopyOptions.Save | DataEntityCopyOptions.CopyRootFieldLimits); }

        /// <summary>
        /// Reverses the direction: obj is the source and this object is the target.
        /// </summary>
        public void CopyFrom(ILonDataObject obj, DataEntityCopyOptions options) {
            obj.CopyTo(this, options);
        }

        public abstract bool HasValueChanged();
        
        public INetworkObject GetObjectFromQuery(string query, bool caseSensitive)
        {
            return ObjectTools.GetObjectFromQuery(this, query, caseSensitive) as INetworkObject;
        }
    }
}
