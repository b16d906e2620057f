/*
 * Exposes one entry of a DetailsCollection as a PropertyGrid row. The descriptor keeps the
 * collection and an index, and each getter reads the entry at that index when called, so the row
 * shows the entry's Name as its label, its Value as help text and the entry object itself as its
 * value.
 */
using System;
using System.ComponentModel;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// One row of a DetailsCollection in the PropertyGrid: named after the BACnet property, its
    /// value the PropertyInfoDetails itself.
    /// </summary>
    public class DetailsCollectionPropertyDescriptor : PropertyDescriptor
    {
        private DetailsCollection _collection = null;
        private int _index = -1;

        /// <summary>
        /// The base name is taken from the entry once, here; DisplayName reads the entry again on
        /// each call.
        /// </summary>
        public DetailsCollectionPropertyDescriptor(DetailsCollection coll, int idx)
            : base(coll[idx].Name, null)
        {
            _collection = coll;
            _index = idx;
        }

        public override AttributeCollection Attributes
        {
            // The row carries an empty attribute set, so it has no category, description or editor
            // attributes.
            get { return new AttributeCollection(null); }
        }

        public override bool CanResetValue(object component)
        {
            return false;
        }

        public override Type ComponentType
        {
            get { return _collection.GetType(); }
        }

        public override string DisplayName
        {
            get { return _collection[_index].Name; }
        }

        public override string Description
        {
            get { return _collection[_index].Value; }
        }

        public override object GetValue(object component)
        {
            return _collection[_index];
        }

        public override bool IsReadOnly
        {
            get { return true; }
        }

        public override string Name
        {
            // The name is "#" followed by the index, for example "#3" for the fourth entry, so
            // rows stay distinct even when two entries share a display name.
            get { return "#" + _index.ToString(); }
        }

        public override Type PropertyType
        {
            // The grid picks its converter and editor from the entry's runtime type, not from a
            // declared type.
            get { return _collection[_index].GetType(); }
        }

        /// <summary>
        /// Does nothing, which matches IsReadOnly and CanResetValue: the row can't be edited or
        /// reset.
        /// </summary>
        public override void ResetValue(object component)
        {
        }

        public override bool ShouldSerializeValue(object component)
        {
            return true;
        }

        public override void SetValue(object component, object value)
        {
        }
    }
}
