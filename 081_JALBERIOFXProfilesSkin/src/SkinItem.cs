/*
 * Turns an application item into a skin entry that carries a type descriptor, a physical quantity
 * name, a key and protocol reference strings, and writes it out as XML. The constructor stores the
 * item and then computes every value once in setTheValues. After that, the properties either
 * return the stored strings or read through to the wrapped item. When the item has struct fields,
 * one child SkinItem is built per field; each child shares the parent's index and protocol and
 * receives the parent's Express reference, so nested references extend it. N2 references are
 * filled only when an N2 profile is supplied.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

using JALBERIO.Utilities.Xml;

using JALBERIO.Common;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Skin;
using JALBERIO.Utilities.Collections.Generics;
using IType = JALBERIO.Common.Types.IType;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.Profiles.Skin
{

    public class SkinItem :  ISkinItem, IOverridableItem
    {
        #region data members
        private string _type;
        private string _physical;
        /// <summary>
        /// setTheValues fills only the Express reference and, with an N2 profile, the N2 reference;
        /// the LON and BACnet references stay null.
        /// </summary>
        private string _n2Ref;
        private string _expRef;
        private string _lonRef;
        private string _bacNetRef;
        private string _id;
        /// <summary>
        /// Express reference of the enclosing struct item. It is empty for a top-level item, so
        /// CalculateExpressRef's Contains check is false for it.
        /// </summary>
        private string _parentRef;

        private bool _isField;
        /// <summary>
        /// Position among items of the same permanence (cp or nv) as counted by the caller. Child
        /// fields inherit their parent's value.
        /// </summary>
        private int _index;
        private IApplicationItem _appItem;
        private List<ISkinItem> _fields;

        private eSkinItemScope _scope;


        #endregion data members

        #region constructors

        public SkinItem(IApplicationItem ni, int index, bool isField) : this(ni, index, isField, null)
        {
        }

        public SkinItem(IApplicationItem apItem, int index, bool isField, IProtocolProfile protocol) : this(apItem, index, isField, protocol, "")
        {
        }

        /// <summary>
        /// Every public construction ends here; the parentRef argument is passed only by the
        /// recursion that builds field children.
        /// </summary>
        private SkinItem(IApplicationItem apItem, int index, bool isField, IProtocolProfile protocol, string parentRef)
        {
            _appItem = apItem;
            _index = index;
            _isField = isField;
            _parentRef = parentRef;
            // Must run before the field loop below, because each child is handed this.ExpressRef,
            // which is computed in here.
            setTheValues(protocol);
            _typeOverride = ((IOverridableItem)apItem).TypeOverride;


            if (((IStructItem)apItem).Fields != null)
            {
                _fields = new List<ISkinItem>();
                SkinItem f;
                foreach (IApplicationItem a in ((IStructItem)apItem).Fields)
                {
                    // Children always get isField true, so their Express reference takes the field
                    // form and chains onto this item's reference.
                    f = new SkinItem(a, index, true, protocol, this.ExpressRef);
                    _fields.Add(f);
                }
            }
        }
        #endregion constructors

        #region public properties

        public eSkinItemScope Scope
        {
            get { return _scope; }
        }

        public string GUID
        {
            get { return _id; }
        }

        public string Name
        {
            get
            {
                return _appItem.Name;
            }
        }




        public eDirection Direction
        {
            get
            {
                return _appItem.Direction;
            }
        }

        public bool IsPermanent
        {
            get
            {
                return _appItem.IsPermanent;
            }
        }


        public string SkinType
        {
            get
            {
                return _type;
            }
        }

        /// <summary>
        /// Unlike SkinType, this is read live from the item's type on every call.
        /// </summary>
        public string SubType
        {
            get
            {
                return _appItem.Type.NumericID.ToString();
            }
        }


        public string Physical
        {
            get
            {
                return _physical;
            }
        }


        public string N2Ref
        {
            get
            {
                return _n2Ref;
            }
        }



        public string LONRef
        {
            get
            {
                return _lonRef;
            }
        }


        public string ExpressRef
        {
            get
            {
                return _expRef;
            }
        }


        public string BACNetRef
        {
            get
            {
                return _bacNetRef;
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<ISkinItem> Fields
        {
            get { return new ReadOnlyList<ISkinItem>(_fields); }
        }


        #endregion public properties

        #region public methods
        public override string ToString()
        {
            return string.Format("Type: {0}, Subtype: {1}, GUID: {2}, Physical: {3}", _type, SubType.ToString(), GUID, _physical);
        }
        /// <summary>
        /// Builds an Item element with Type, Subtype, Physical and PointKey attributes and a
        /// References child that holds one Reference per protocol, tagged N2, LON, Express and
        /// BACnet.
        /// </summary>
        public XmlNode ToXmlNode(XmlDocument doc)
        {
            string[] attribs = {"Type=" + _type,
					"Subtype=" + SubType.ToString(),
					"Physical=" + _physical,
					"PointKey=" + this.GUID};

            XmlNode node = XmlUtility.CreateNode(doc, "Item", null, attribs);
            XmlNode refs = XmlUtility.AddNode(doc, node, "References", "");

            XmlUtility.AddNode(doc, refs, "Reference", _n2Ref, new string[] { "Type=N2" });
            XmlUtility.AddNode(doc, refs, "Reference", _lonRef, new string[] { "Type=LON" });
            XmlUtility.AddNode(doc, refs, "Reference", _expRef, new string[] { "Type=Express" });
            XmlUtility.AddNode(doc, refs, "Reference", _bacNetRef, new string[] { "Type=BACnet" });

            return node;
        }

        #endregion public methods

        #region private methods

        private void setTheValues(IProtocolProfile protocol)
        {
            // The GUID is computed first because CalculateN2Ref looks the point up by it.
            _id = CalculateGUID();
            _type = GetTypeDescriptor();
            _physical = GetQuantityDescriptor();


            _n2Ref = null;
            _lonRef = null;
            _bacNetRef = null;

            _expRef = CalculateExpressRef();

            if (protocol != null)
            {
                if (protocol is IN2FXProfile)
                {
                    _n2Ref = CalculateN2Ref(protocol as IN2FXProfile);
                }
            }

        }

        /// <summary>
        /// Only network items have a key. For any other item the result is empty and _scope keeps
        /// its default value.
        /// </summary>
        private string CalculateGUID()
        {

            string guid = "";

            if (_appItem is INetworkItem)
            {
                guid = (_appItem as INetworkItem).Key;
                _scope = eSkinItemScope.INTERNAL;
            }
            return guid;

        }



        private string CalculateExpressRef()
        {

            StringBuilder sb = new StringBuilder();
            sb.Append("apd://");

            if (_isField)
            {
                if (this.IsPermanent)
                    sb.Append("cpfield?index=");
                else
                    sb.Append("nvfield?index=");

                sb.Append(this._index.ToString());

                // setup the fieldindexes portion of the express ref string
                if (!_parentRef.Contains("fieldindex"))
                    sb.Append("&fieldindex=");
                else // means that the this field uses an already existing fieldindexes portion of the express ref string
                {
                    sb = new StringBuilder();
                    sb.Append(_parentRef+",");
                }
                // Assumes every field item implements IFieldItem; this is where the cast is
                // dereferenced.
                sb.Append((_appItem as IFieldItem).Index.ToString()); // the field index within the parent struct item
            }
            else
            {
                if (this.IsPermanent)
                    sb.Append("cp?index=");
                else
                    sb.Append("nv?index=");

                sb.Append(this._index.ToString());
                

            }

            return sb.ToString();

        }

        private string CalculateN2Ref(IN2FXProfile n2Profile)
        {

            StringBuilder sb = new StringBuilder();



            IN2Point point = n2Profile.GetPointFromKey(this.GUID);
            if (point != null)
            {
                sb.Append("n2://prn?");
                IRegion region = point.Region;
                sb.Append(region.Name);
                sb.Append("-");
                sb.Append((point.ObjectNumber + 1).ToString());
            }
            else
            {
                // Reached only when no standard point matched the key.
                ICustomPoint customPoint = n2Profile.CustomPoints[this.GUID];
                if (customPoint != null)
                {
                    sb.Append("n2://record?RefExport=");
                    sb.Append(customPoint.RecordID);
                    sb.Append("&Length=");
                    sb.Append(_appItem.Type.Length);
                }
            }

            // The whole reference is lowercased, including region names and record IDs.
            return sb.ToString().ToLower();
        }

        private string CalculateLONRef()
        {
            StringBuilder sb = new StringBuilder();


            return sb.ToString();

        }

        private string CalculateBACnetRef()
        {
            StringBuilder sb = new StringBuilder();

            return sb.ToString();
        }




        /// <summary>
        /// The specific numeric type IDs are tested before the type kind, so they win even if their
        /// type is numeric. Enum types share the "numeric" descriptor, and any other kind yields an
        /// empty string.
        /// </summary>
        private string GetTypeDescriptor()
        {


            IType t = _appItem.Type;
            int itemType = t.NumericID;
            string typeDesc = "";

            //e.g. special cases:
            //	// OccupancyScheduler	class="occupancyscheduler"
            //	// OnOffScheduler		class="onoffscheduler"
            //	// Calendar				class="calendar"
            //	// Switch2Enu_On_Off	class="switch2enu_on_off"

            if (itemType == 40050 || itemType == 40051)
                typeDesc = "occupancyscheduler";
            else
                if (itemType == 40060 || itemType == 40061)
                    typeDesc = "onoffscheduler";
                else
                    if (itemType == 40070)
                        typeDesc = "calendar";
                    else
                        if (itemType == 95)
                            typeDesc = "switch2enu_on_off";
                        else
                            if (t is INumericType)
                                typeDesc = "numeric";
                            else
                                if (t is IEnumType)
                                    typeDesc = "numeric";
                                else
                                    if (t is IStructType)
                                        typeDesc = "struct";

            return typeDesc;
        }

        /// <summary>
        /// Returns the quantity name of a numeric type. Non-numeric types, a missing quantity or
        /// any exception during the lookup all leave the default "-".
        /// </summary>
        private string GetQuantityDescriptor()
        {
            string qd = "-";
            try
            {
                IType t = _appItem.Type;
                if (t is INumericType)
                {
                    INumericType nt = t as INumericType;
                    IQuantity q = nt.Quantity;
                    if (q != null)
                        qd = q.Name;
                }
            }
            catch
            {
            }

            return qd;
        }

        #endregion private methods

        #region IOverridableItem
        private IType _typeOverride;

        public IType TypeOverride
        {
            get
            {
                return _typeOverride;
            }
            set
            {
                throw new Exception("The method or operation is not implemented.");
            }
        }

        #endregion IOverridableItem
    }

}
