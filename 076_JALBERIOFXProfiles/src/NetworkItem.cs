using System;
using System.Linq;
using System.Text;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Profiles
{
    [Serializable]
    public abstract class NetworkItem : BaseItem, INetworkItem, ICompilableItem
    {
        private bool m_Visible;
        private bool m_Mandatory;
        private short m_ArrayIndex;
        private short m_StructIndex;

        /// <summary>
        /// References start as "0000" until they are set.
        /// </summary>
        private String m_Reference = "0000";

        private string m_PointKey;

        /// <summary>
        /// The counters are static, so numbering runs on across all network items until
        /// ResetIndexes is called.
        /// </summary>
        private static short theArrayIndex = 0;
        private static short theStructIndex = 0;

        public static void ResetIndexes()
        {
            theArrayIndex = 0;
            theStructIndex = 0;
        }

        public NetworkItem():base() {;}

        public NetworkItem(string name) : base(name) { ;}

        public NetworkItem(string name, IType type) : this(name, type, true, false, false) { ;}

        /// <summary>
        /// Only visible top-level struct items get a number: arrays from the array counter, other
        /// structs from the struct counter; all other items keep -1.
        /// </summary>
        public NetworkItem(string name, IType type, bool visible, bool mandatory, bool isField):base(name, type)
        {
            IsFieldItem = isField; ;
            m_Mandatory = mandatory;
            m_Visible = visible;
            m_ArrayIndex = -1;
            m_StructIndex = -1;
            // The non-short-circuit & evaluates both flags; the result matches &&, since both are
            // plain bools.
            if (!isField & visible)
            {
                IStructType structType = type as IStructType;
                if (structType != null)  //In case it is a strcture
                { 
                    if (structType.IsArray)     // it is an array
                    {
                        m_ArrayIndex = theArrayIndex;
                        // Incrementing past 32767 wraps to negative values without an error.
                        theArrayIndex++;
                    }
                    else                        // it is an structure
                    {
                        m_StructIndex = theStructIndex;
                        theStructIndex++;
                    }
                }
            }
        }

        public short ArrayIndex { get { return m_ArrayIndex; } }

        public short StructIndex { get { return m_StructIndex; } }

        public bool IsVisible { get {return m_Visible; } }

        public bool IsMandatory { get { return m_Mandatory; } }

        /// <summary>
        /// Keys are dotted paths, e.g. base "A" with field "b" holding field "c" gives "A.b" and
        /// "A.b.c". Fields that are no network items (those of a copy built on the common struct item, 102's
        /// WatchedItem) keep their keys.
        /// </summary>
        private void pSetInnerKeys(string baseKey, IFieldItems oFields)
        {
            foreach (NetworkItem oAuxField in oFields.OfType<NetworkItem>())
            {
                oAuxField.Key = baseKey + "." + oAuxField.Name;
                if (oAuxField.Fields != null)
                {
                    pSetInnerKeys(oAuxField.Key, oAuxField.Fields);
                }
            }
        }

        /// <summary>
        /// A struct item's fields take their keys from the item's, so that the fields of two items of
        /// one struct type are told apart ("PGeneric_Profile\NVS\NV4.state").
        /// </summary>
        public override string Key
        {
            get { return base.Key; }
            set
            {
                base.Key = value;
                if (Fields != null)
                    pSetInnerKeys(value, Fields);
            }
        }

        public string Reference { get { return m_Reference; } set { m_Reference = value; } }

        /// <summary>
        /// Until a point key is set, the item's Key serves as its point key.
        /// </summary>
        public string PointKey { get { return m_PointKey ?? Key; } set { m_PointKey = value; } }

        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();

            sb.Append("Key: ");
            sb.Append(Key);
            sb.Append(", ");

            sb.Append("Name: ");
            sb.Append(Name);
            sb.Append(", ");

            sb.Append("Type: ");
            if (Type != null)
            {
                sb.Append(Type.NumericID.ToString());
            }
            else
            {
                sb.Append("<NULL>");
            }
            sb.Append(", ");

            sb.Append("Permanent: ");
            sb.Append(IsPermanent.ToString());

            return sb.ToString();
        }
    }
}
