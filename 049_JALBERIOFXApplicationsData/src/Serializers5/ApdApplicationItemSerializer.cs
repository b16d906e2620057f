/*
 * Writes one application item as an XML element made of a header and an optional ExtendedInfo
 * child. Serialize builds the header with InnerSerializeHeader, builds the extra part with
 * InnerSerializeExtendedInfos and joins them through XmlUtility.AppendNode; both builders are
 * virtual. The root element name comes from the constructor and defaults to ApPoint. The extended
 * part applies only to network items: it records canvas location, export index, the item's own
 * type override, and, through a recursive walk of nested fields, the type overrides of leaf fields
 * gathered under one Struct TypeOverride element. GetSerializedValue is a static helper that turns
 * values into text and recurses into struct fields.
 */
using System;
using System.Xml;

using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
    public class ApdApplicationItemSerializer
    {
        protected const string XML_ELEM_APPLICATIONITEM_DEFAULT = "ApPoint";
        protected const string XML_ATTR_APPLICATIONITEM_KEY = "Key";
        protected const string XML_ATTR_APPLICATIONITEM_NAME = "Name";
        protected const string XML_ATTR_APPLICATIONITEM_DIRECTION = "Direction";
        protected const string XML_ATTR_APPLICATIONITEM_TYPE = "Type";
        protected const string XML_ATTR_APPLICATIONITEM_VALUE = "Value";
        protected const string XML_ATTR_APPLICATIONITEM_ISPERMANENT = "Permanent";
        protected const string XML_ATTR_APPLICATIONITEM_TYPEOVERRIDE = "TypeOverride";
        protected const string XML_ELEM_APPLICATIONITEM_EXTENDEDINFO = "ExtendedInfo";
        protected const string XML_ELEM_APPLICATIONITEM_FIELDS = "Fields";
        protected const string XML_ELEM_APPLICATIONITEM_FIELD = "Field";
        protected const string XML_ELEM_APPLICATIONITEM_STATES = "States";
        protected const string XML_ELEM_APPLICATIONITEM_STATE = "State";
        protected const string XML_ATT_EXTENDEDINFOS_LOCATION = "Location";
        protected const string XML_ATT_EXTENDEDINFOS_EXPORTINDEX = "ExportIndex";

        /// <summary>
        /// Name of the root element. It is fixed at construction and used by InnerSerializeHeader.
        /// </summary>
        protected string sApplicationItemName;

        public ApdApplicationItemSerializer()
        {
            sApplicationItemName = XML_ELEM_APPLICATIONITEM_DEFAULT;
        }

        public ApdApplicationItemSerializer(string defaultName)
        {
            // The name is not checked here; it goes straight to CreateElement when Serialize runs.
            sApplicationItemName = defaultName;
        }

        public virtual XmlElement Serialize(XmlDocument destDoc, IApplicationItem oAppItem)
        {
            XmlElement oRootEl = InnerSerializeHeader(destDoc, oAppItem);
            // This returns null for items that are not INetworkItem; the null result is passed on
            // to AppendNode as is.
            XmlElement oExtEl = InnerSerializeExtendedInfos(destDoc, oAppItem);
            XmlUtility.AppendNode(destDoc, oRootEl, oExtEl);

            return oRootEl;
        }

        protected virtual XmlElement InnerSerializeHeader(XmlDocument destDoc, IApplicationItem oAppItem)
        {
            XmlElement oRootEl = destDoc.CreateElement(sApplicationItemName);
            XmlUtility.AddAttribute(destDoc, oRootEl, XML_ATTR_APPLICATIONITEM_KEY, oAppItem.Key);
            XmlUtility.AddAttribute(destDoc, oRootEl, XML_ATTR_APPLICATIONITEM_NAME, oAppItem.UserName);
            // Any direction other than Input becomes "Out", so only two values ever appear.
            XmlUtility.AddAttribute(destDoc, oRootEl, XML_ATTR_APPLICATIONITEM_DIRECTION, oAppItem.Direction == eDirection.Input ? "In" : "Out");

            // With a null type, the Type attribute is left out.
            if (oAppItem.Type != null)
            {
                XmlUtility.AddAttribute(destDoc, oRootEl, XML_ATTR_APPLICATIONITEM_TYPE, oAppItem.Type.NumericID); //NumericId = indice del tipo
            }
            // Value and Permanent appear only for permanent items. Permanent="1" is still written
            // when the value is null and no Value attribute is added.
            if (oAppItem.IsPermanent)
            {
                DoSerializeValue(destDoc, oRootEl, XML_ATTR_APPLICATIONITEM_VALUE, oAppItem);
                XmlUtility.AddAttribute(destDoc, oRootEl, XML_ATTR_APPLICATIONITEM_ISPERMANENT, "1");
            }
            return oRootEl;
        }

        protected virtual void DoSerializeValue(XmlDocument destDoc, XmlElement oRootEl, string sNodeName, IApplicationItem oAppItem)
        {
            IValue value = oAppItem.Value;

            string sValue = "";

            if (value != null)
            {
                // isAttribute is false here, so an enum value is written in its full state form
                // and not just its number, even though the result goes into an attribute.
                sValue = GetSerializedValue(value, false);
                XmlUtility.AddAttribute(destDoc, oRootEl, sNodeName, sValue);
            }
        }

        /// <summary>
        /// Enums give their numeric state value when isAttribute is true, and otherwise the state
        /// serialized with ',' and true. Structs give braces around each field's text, each padded
        /// with one space on both sides, so two fields reading "1" and "2" give "{ 1  2 }", and
        /// nested structs nest their braces. isAttribute is passed down to every field.
        /// </summary>
        public static string GetSerializedValue(IValue oValue, bool isAttribute)
        {
            string sValue;

            if (oValue is IEnumValue)
            {
                IEnumValue evalue = (IEnumValue)oValue;

                if (isAttribute)
                    sValue = evalue.ToState().Value.ToString(); //Numeric Value

                else
                    sValue = evalue.ToState().Serialize(',', true);
            }
            else if (oValue is IStructValue)
            {
                // Wrap strings for struct value
                IStructValue strV = (IStructValue)oValue;
                sValue = "{";
                foreach (IValue value in strV.Fields)
                {
                    // Wrap single value
                    sValue += " " + ApdApplicationItemSerializer.GetSerializedValue(value, isAttribute) + " ";
                }
                sValue += "}";
            }
            else
                sValue = oValue.Serialize();

            return sValue;
        }

        protected virtual XmlElement InnerSerializeExtendedInfos(XmlDocument destDoc, IApplicationItem oAppItem)
        {
            XmlElement oExtEl = null;

            INetworkItem oNetAppItem = oAppItem as INetworkItem;
            // Items that are not network items get no ExtendedInfo at all.
            if (oNetAppItem == null) return oExtEl;

            oExtEl = destDoc.CreateElement(XML_ELEM_APPLICATIONITEM_EXTENDEDINFO);

            // Serialize location
            ICanvasElement oCanvaItem = oAppItem as ICanvasElement;
            if (oCanvaItem != null && oCanvaItem.Location != null)
            {
                // Location is written as X and Y joined by a semicolon, so a point at 120, 45
                // gives "120;45". It is skipped when the item is not on a canvas or has no
                // location.
                XmlUtility.AddAttribute(destDoc, oExtEl, XML_ATT_EXTENDEDINFOS_LOCATION, oCanvaItem.Location.X.ToString() + ";" + oCanvaItem.Location.Y.ToString());
            }

            // Serialize Export index 
            XmlUtility.AddAttribute(destDoc, oExtEl, XML_ATT_EXTENDEDINFOS_EXPORTINDEX, oNetAppItem.ExportIndex);

            if (oAppItem.TypeOverride != null)
            {
                XmlNode overrideNode = XmlUtility.AddNode(destDoc, oExtEl, XML_ATTR_APPLICATIONITEM_TYPEOVERRIDE);
                // The override is tested through IApplicationItem but written through the
                // INetworkItem view of the same object.
                _saveOverridenType(destDoc, (XmlElement)overrideNode, oNetAppItem);
            }

            if (oAppItem.Fields != null)
            {
                // Starting with count at zero and no Fields element means the first leaf that has
                // an override creates the shared Struct TypeOverride container.
                int count = 0;
                XmlElement oFieldsEl = null;
                _saveFieldsOverride(destDoc, oExtEl, ref oFieldsEl, oNetAppItem.Fields, "", ref count);
            }

            return oExtEl;
        }

        /// <summary>
        /// Walks the field tree depth first. A field counts as a leaf when its Fields is null, and
        /// only leaves with a TypeOverride are written. Each is written as a Field whose Name is
        /// the dotted path, so a leaf Temp under Zone gives "Zone.Temp". This Struct TypeOverride
        /// can sit next to the item's own TypeOverride under the same ExtendedInfo.
        /// </summary>
        private static void _saveFieldsOverride(XmlDocument doc, XmlElement oExtElement, ref XmlElement oFieldsElement, IFieldItems fields, string parentName, ref int count)
        {
            XmlElement nodeFieldsElem, nodeFldElem;
            foreach (IFieldItem item in fields)
            {
                // Every field is assumed to be an INetworkItem; if not, netItem is null and the
                // next line throws.
                INetworkItem netItem = item as INetworkItem;

                if (netItem.Fields == null)
                {
                    if (netItem.TypeOverride != null)
                    {
                        // When count is above zero, oFieldsElement is the one created by the first
                        // leaf. It is passed down and back by reference, so every later leaf, at
                        // any level, is written into it.
                        if (count == 0)
                        {
                            nodeFldElem = doc.CreateElement(XML_ATTR_APPLICATIONITEM_TYPEOVERRIDE);
                            nodeFldElem.SetAttribute(XML_ATTR_APPLICATIONITEM_TYPE, "Struct");
                            oExtElement.AppendChild(nodeFldElem);

                            oFieldsElement = doc.CreateElement(XML_ELEM_APPLICATIONITEM_FIELDS);
                            nodeFldElem.AppendChild(oFieldsElement);
                        }

                        nodeFieldsElem = doc.CreateElement(XML_ELEM_APPLICATIONITEM_FIELD);
                        nodeFieldsElem.SetAttribute(XML_ATTR_APPLICATIONITEM_NAME, parentName + netItem.Name);
                        oFieldsElement.AppendChild(nodeFieldsElem);

                        _saveOverridenType(doc, nodeFieldsElem, netItem);

                        // count counts only the leaves written, and only its difference from zero
                        // is ever tested.
                        count++;
                    }
                }
                else
                {
                    // The full parent path plus this name and "." is used as the prefix, so deeper
                    // paths keep every level.
                    _saveFieldsOverride(doc, oExtElement, ref oFieldsElement, netItem.Fields, parentName + netItem.Name + ".", ref count);
                }
            }
        }

        /// <summary>
        /// An enum override writes Type="Enum" plus a States list of Value and Name pairs in the
        /// enum's order. A numeric override writes its NumericID as Type. Any other override writes
        /// no Type attribute and no states.
        /// </summary>
        private static void _saveOverridenType(XmlDocument doc, XmlElement oFatherElem, INetworkItem overrideItem)
        {
            XmlElement stateElem;
            string enumType = "";

            if (overrideItem.TypeOverride is IEnumType)
            {
                oFatherElem.SetAttribute(XML_ATTR_APPLICATIONITEM_TYPE, "Enum");
                enumType = "Enum";
            }
            else if (overrideItem.TypeOverride is INumericType)
            {
                oFatherElem.SetAttribute(XML_ATTR_APPLICATIONITEM_TYPE, overrideItem.TypeOverride.NumericID.ToString());
                enumType = "Numeric";
            }

            // enumType only records which branch ran, so the States list is built just for enums.
            if (enumType == "Enum")
            {
                XmlElement statesElem = doc.CreateElement(XML_ELEM_APPLICATIONITEM_STATES);
                oFatherElem.AppendChild(statesElem);

                foreach (IState state in ((IEnumType)overrideItem.TypeOverride).States)
                {
                    stateElem = doc.CreateElement(XML_ELEM_APPLICATIONITEM_STATE);
                    statesElem.AppendChild(stateElem);

                    stateElem.SetAttribute(XML_ATTR_APPLICATIONITEM_VALUE, state.Value.ToString());
                    stateElem.SetAttribute(XML_ATTR_APPLICATIONITEM_NAME, state.Name);
                }
            }
        }
    }
}
