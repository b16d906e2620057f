/*
 * Converts a BACnet profile into a detached XML tree. The root BACnetProfile element carries the
 * measure system as UoM. Under it, an Objs list holds one Obj per non-device object, and each Obj
 * holds a Props list with only the properties whose design qualifiers ask to be saved. The
 * attributes of each Prop depend on which property interface it implements, tested in a fixed
 * order. The returned node is created by a private XmlDocument, so a caller must import it before
 * appending it to another document.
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
using JALBERIO.Common;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.FX.Common;
using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    public class ApdBACnetProfileSerializer
    {
        public ApdBACnetProfileSerializer()
        {
        }

        public XmlNode Serialize(IBACnetProfile profile)
        {

            // A null profile yields null rather than an exception, so callers must check the
            // result.
            if (profile == null)
                return null;

            // The document serves only to create nodes. rootNode is never appended to it, so the
            // caller receives a node with no parent.
            XmlDocument oDoc = new XmlDocument();

            XmlNode rootNode = oDoc.CreateNode(XmlNodeType.Element, "BACnetProfile", "");

            #region Mesaure System

            // Create a new attribute.
            XmlAttribute attr;

            attr = rootNode.Attributes.Append(oDoc.CreateAttribute("UoM"));
            // The measure system is stored as its ToString text.
            attr.Value = profile.MeasureSystem.ToString();

            #endregion



            XmlNode objsNode, objNode, propsNode, propNode, statesNode, stateNode;
            JALBERIO.BACnet.Core.DesignQualifiers dq;
            IFXBACnetItemProperty itemProp;
            objsNode = rootNode.AppendChild(oDoc.CreateNode(XmlNodeType.Element, "Objs", ""));
            // Objects keep the order of FXBACnetObjs, and the Obj elements are written in that
            // order.
            foreach (IFXBACnetObject obj in profile.FXBACnetObjs)
            {
                // Do not serialize the device object
                if (obj.Type == eBACnetObjectTypes.Device)
                    continue;

                objNode = objsNode.AppendChild(oDoc.CreateNode(XmlNodeType.Element, "Obj", ""));
                attr = objNode.Attributes.Append(oDoc.CreateAttribute("Id"));
                // The object type is written as its integer value, not its name, so a type whose
                // underlying value is 3 gives Id="3".
                attr.Value = Convert.ToInt32(obj.Type).ToString();

                propsNode = objNode.AppendChild(oDoc.CreateNode(XmlNodeType.Element, "Props", ""));

                // The foreach casts every design property to FXBACnetProperty, so an element of
                // another class throws InvalidCastException.
                foreach (FXBACnetProperty prop in obj.DesignProperties)
                {
                    dq = prop.DesignQualifiers;
                    // Properties not marked ToBeSaved leave no trace. An object whose properties
                    // are all unsaved still gets an empty Props element.
                    if (dq.ToBeSaved)
                    {
                        propNode = propsNode.AppendChild(oDoc.CreateNode(XmlNodeType.Element, "Prop", ""));
                        attr = propNode.Attributes.Append(oDoc.CreateAttribute("Id"));
                        attr.Value = prop.BACnetPropertyIdentifier.ToString();
                        // The checks run in order: item, states, device, object reference, then
                        // plain. A property that implements several of these interfaces is written
                        // only by the first branch it matches.
                        if (prop is IFXBACnetItemProperty)
                        {
                            // This cast assumes that every item property also implements
                            // IFXBACnetAssociableProperty; otherwise it throws.
                            if (((IFXBACnetAssociableProperty)prop).IsExplicitLink)
                            {
                                // An explicit link stores the same value text under FXItmKey
                                // instead of Value, so a reader must tell the two cases apart by
                                // attribute name.
                                attr = propNode.Attributes.Append(oDoc.CreateAttribute("FXItmKey"));
                                attr.Value = prop.Value.Value;

                                itemProp = (IFXBACnetItemProperty)prop;
                                // Commandable is written only when an item is attached and the
                                // property is an IFXSwBACnetItemProperty; a linked property with
                                // no item gets FXItmKey alone.
                                if (itemProp.Item != null && itemProp is IFXSwBACnetItemProperty)
                                {
                                    attr = propNode.Attributes.Append(oDoc.CreateAttribute("Commandable"));
                                    attr.Value = Convert.ToString(((IFXSwBACnetItemProperty)itemProp).Commandable);
                                }
                            }
                            else
                            {
                                attr = propNode.Attributes.Append(oDoc.CreateAttribute("Value"));
                                attr.Value = prop.Value.Value;
                            }
                        }
                        else if (prop is IFXBACnetStatesProperty)
                        {
                            // Only the property with identifier 110 also carries its value as
                            // FXId; every other states property keeps just its States list.
                            if (prop.BACnetPropertyIdentifier == 110)
                            {
                                attr = propNode.Attributes.Append(oDoc.CreateAttribute("FXId"));
                                attr.Value = prop.Value.Value;
                            }


                            // If this is enum property check for states
                            IFXBACnetStatesProperty sProp = (IFXBACnetStatesProperty)prop;
                            // A null States collection adds no States element, while an empty one
                            // adds an empty States element.
                            if (sProp.States != null)
                            {
                                statesNode = propNode.AppendChild(oDoc.CreateNode(XmlNodeType.Element, "States", ""));
                                foreach (IState state in sProp.States)
                                {
                                    stateNode = statesNode.AppendChild(oDoc.CreateNode(XmlNodeType.Element, "State", ""));
                                    attr = stateNode.Attributes.Append(oDoc.CreateAttribute("Name"));
                                    attr.Value = state.Name;
                                    attr = stateNode.Attributes.Append(oDoc.CreateAttribute("Value"));
                                    attr.Value = state.Value.ToString();
                                }
                            }
                        }
                        else if (prop is IFXBACnetDeviceProperty)
                        {
                            attr = propNode.Attributes.Append(oDoc.CreateAttribute("Value"));
                            attr.Value = prop.Value.Value;

                            attr = propNode.Attributes.Append(oDoc.CreateAttribute("AppOverride"));
                            attr.Value = ((IFXBACnetDeviceProperty)prop).ApplicationOverride.ToString();
                        }
                        else if (prop is IFXBACnetObjectProperty)
                        {
                            IFXBACnetObject refObj = ((IFXBACnetObjectProperty)prop).BACnetObject;
                            // A reference with no target object still produces a Prop element, but
                            // it carries only its Id.
                            if (refObj != null)
                            {
                                attr = propNode.Attributes.Append(oDoc.CreateAttribute("ObjId"));
                                attr.Value = refObj.Identifier.ToString();

                                attr = propNode.Attributes.Append(oDoc.CreateAttribute("ObjType"));
                                // ObjType uses the same integer form as the Obj Id attribute, so
                                // both can be read back the same way.
                                attr.Value = Convert.ToInt32(refObj.Type).ToString();
                            }
                        }
                        else
                        {
                            attr = propNode.Attributes.Append(oDoc.CreateAttribute("Value"));
                            attr.Value = prop.Value.Value;
                        }
                    }
                }
            }

            return rootNode;
        }
    }
}
