using System;

using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.FX.Profiles.BACnet.Values;

namespace JALBERIO.FX.Profiles.BACnet
{
    /// <summary>
    /// Design copy of a template property: identifier and qualifiers come from the template, the
    /// value is held by this copy, so the template keeps its own.
    /// </summary>
    [Serializable]
    public class FXBACnetProperty : BACnetProperty
    {
        private string _name;
        private BACnetValue _value;
        private IFXBACnetObject _parent;

        public FXBACnetProperty(BACnetProperty bacnetProp)
        {
            _name = bacnetProp.GetType().Name;
            base.Value = bacnetProp.Value;
            BACnetPropertyIdentifier = bacnetProp.BACnetPropertyIdentifier;
            GenericQualifiers = bacnetProp.GenericQualifiers;
            DesignQualifiers = bacnetProp.DesignQualifiers;
            CommissioningQualifiers = bacnetProp.CommissioningQualifiers;
            CompileQualifiers = bacnetProp.CompileQualifiers;
            _value = new BACnetValue(bacnetProp);
        }

        public string Name
        {
            get { return _name; }
        }

        public new BACnetValue Value
        {
            get { return _value; }
        }

        /// <summary>
        /// The object the property belongs to.
        /// </summary>
        public IFXBACnetObject Parent
        {
            get { return _parent; }
        }

        internal void SetParent(IFXBACnetObject parent)
        {
            _parent = parent;
        }

        /// <summary>
        /// Text shown for the property; the value itself unless a property kind says otherwise.
        /// </summary>
        internal virtual string PresentationValue()
        {
            return _value.Value;
        }
    }
}
