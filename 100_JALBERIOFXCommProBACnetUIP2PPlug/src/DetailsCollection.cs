/*
 * Holds PropertyInfoDetails items and describes itself to the component model as one property per
 * item. A PropertyGrid that inspects the collection therefore lists its elements as rows instead
 * of the collection's own members. GetProperties builds those descriptors by index, and the other
 * ICustomTypeDescriptor members return the default TypeDescriptor answers for this object.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    public class DetailsCollection: CollectionBase, ICustomTypeDescriptor
    {
        private PropertyDescriptorCollection _pds;

        #region Methods
        /// <summary>
        /// Add an item to the collection
        /// </summary>
        /// <param name="details">Item to add</param>
        public void Add(PropertyInfoDetails details)
        {
            List.Add(details);
        }

        /// <summary>
        /// Remove an item from the collection
        /// </summary>
        /// <param name="details">Item to remove</param>
        public void Remove(PropertyInfoDetails details)
        {
            List.Remove(details);
        }

        /// <summary>
        /// Smart indexer or the collection
        /// </summary>
        public PropertyInfoDetails this[int index]
        {
            get
            {
                return (PropertyInfoDetails)List[index];
            }
        }
        #endregion Methods

        #region ICustomTypeDescriptor impl
        public String GetClassName()
        {
            // Passing true makes TypeDescriptor ignore this object's custom descriptor, which
            // keeps it from calling back into these methods; the other delegating members below
            // use the same flag for the same reason.
            return TypeDescriptor.GetClassName(this, true);
        }

        public AttributeCollection GetAttributes()
        {
            return TypeDescriptor.GetAttributes(this, true);
        }

        public String GetComponentName()
        {
            return TypeDescriptor.GetComponentName(this, true);
        }

        public TypeConverter GetConverter()
        {
            return TypeDescriptor.GetConverter(this, true);
        }

        public EventDescriptor GetDefaultEvent()
        {
            return TypeDescriptor.GetDefaultEvent(this, true);
        }

        public PropertyDescriptor GetDefaultProperty()
        {
            return TypeDescriptor.GetDefaultProperty(this, true);
        }

        public object GetEditor(Type editorBaseType)
        {
            return TypeDescriptor.GetEditor(this, editorBaseType, true);
        }

        public EventDescriptorCollection GetEvents(System.Attribute[] attributes)
        {
            return TypeDescriptor.GetEvents(this, attributes, true);
        }

        public EventDescriptorCollection GetEvents()
        {
            return TypeDescriptor.GetEvents(this, true);
        }

        public object GetPropertyOwner(PropertyDescriptor pd)
        {
            // Every item descriptor reports this collection as the owner of its value.
            return this;
        }
        #endregion ICustomTypeDescriptor impl

        public PropertyDescriptorCollection GetProperties(System.Attribute[] attributes)
        {
            // The attribute filter is ignored, so filtered and unfiltered requests return the same
            // per-item set.
            return GetProperties();

        }

        public PropertyDescriptorCollection GetProperties()
        {
            // Create a new descriptor collection
            // with one descriptor per item.
            _pds = new PropertyDescriptorCollection(null);

            for (int i = 0; i < List.Count; i++)
            {
                DetailsCollectionPropertyDescriptor pd = new DetailsCollectionPropertyDescriptor(this, i);
                _pds.Add(pd);
            }

            // Return the collection.
            return _pds;
        }

    } // DetailsCollection
} // namespace
