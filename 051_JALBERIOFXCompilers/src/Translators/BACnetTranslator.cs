/*
 * Turns an application's BACnet protocol profile into a firmware database area. Translate fetches
 * the BACnet profile, and _buildCompilingInfo converts each BACnet object and its compilable
 * design properties into compiler objects holding typed compiler properties. BACnetCompiler then
 * writes that model as text into string builders, and each builder's text becomes the content of a
 * BACnetObjs table. The database format decides the shape of the result: the intermediate format
 * gives an extended area with two sub-areas, one for objects and one for the service list, while
 * any other format gives a single flat area holding one objects table. _getPropertyValueType maps
 * profile value types to compiler data types.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.BACnet.Core;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Network;
using JALBERIO.Common.Types;
using JALBERIO.FX.Compilers.BACnet;
using JALBERIO.FX.Compilers.BACnet.Interfaces;
using JALBERIO.FX.Common.Database;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Compilers.Translators
{
    public class BACnetTranslator : AreaTranslator
    {
        /// <summary>
        /// Version byte passed both to the intermediate extended area and to the compiler info.
        /// </summary>
        const byte AREA_VERSION = 0x00;
        const byte CDB_VERSION = 0x00;

        /// <summary>
        /// Compiling dictionary used to resolve a linked network item's key into its hex
        /// application reference.
        /// </summary>
        private readonly ICompilingDictionary m_References;

        public BACnetTranslator(FwDatabase db, ICompilingDictionary references)
            : base(db)
        {
            m_References = references;
        }

        override public DBArea Translate(Object source)
        {
            IProtocolProfile protocolProfile = null;
            IBACnetCompilerInfo oCompilingInfo = null;
            BACnetCompiler oBACnetCompiler = null;
            StringBuilder oBACnetBuilder = null;
            StringBuilder oSvcBACnetBuilder = null;
            DBArea oBACnetArea = null;
            DBExtendedArea oBACnetSubArea = null;
            DBExtendedArea oSvcAreaBACnetArea = null;

            IApplication oSourceApp = source as IApplication;
            Check.Assert(oSourceApp != null, "source must be an IApplication");
            protocolProfile = oSourceApp.NetworkProfile.GetProtocolProfile(eProtocolProfiles.BACnet);
            // The protocol profile is cast to IBACnetProfile, so a profile of any other type
            // throws InvalidCastException here.
            oCompilingInfo = _buildCompilingInfo((IBACnetProfile)protocolProfile);
            oBACnetCompiler = new BACnetCompiler();
           
            oBACnetBuilder = new StringBuilder();
            oSvcBACnetBuilder = new StringBuilder();
            // The intermediate format compiles with a second builder so that service-list text is
            // produced along with the objects text. The two texts go into separate sub-areas under
            // one BACnet extended area.
            if (m_Database.DBFormat == eCDBApplicationFormat.Intermediate)
            {
                oBACnetCompiler.Compile(oCompilingInfo, false, ref oBACnetBuilder, ref oSvcBACnetBuilder);
                oBACnetArea = new DBExtendedArea(AREA_VERSION, eDBArea.BACnet);

                // Both sub-areas are created with the same fixed first argument and receive a
                // BACnetObjs table built from their own builder's text.
                oBACnetSubArea = new DBExtendedArea(77, eDBArea.BACnetObjects);
                DBTable oBacnetObjsTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.BACnetObjs, oBACnetBuilder.ToString());
                oBACnetSubArea.AddTable(oBacnetObjsTable);
                (oBACnetArea as DBExtendedArea).AddArea(oBACnetSubArea);

                oSvcAreaBACnetArea = new DBExtendedArea(77, eDBArea.BACnetSvcList);
                DBTable oSvcBacnetObjsTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.BACnetObjs, oSvcBACnetBuilder.ToString());
                oSvcAreaBACnetArea.AddTable(oSvcBacnetObjsTable);
                (oBACnetArea as DBExtendedArea).AddArea(oSvcAreaBACnetArea);
            }
            else
            {
                // For every non-intermediate format, the overload without the service builder is
                // used, so only objects text exists and it goes straight into a CAL_BACnet area
                // that has no sub-areas.
                oBACnetCompiler.Compile(oCompilingInfo, false, ref oBACnetBuilder);
                oBACnetArea = new DBArea(eDBArea.CAL_BACnet);
                DBTable oBacnetObjsTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.BACnetObjs, oBACnetBuilder.ToString());
                oBACnetArea.AddTable(oBacnetObjsTable);
            }

            return oBACnetArea;
        }

        /// <summary>
        /// Builds the compiler input in two parts: one fixed service entry, then one compiler
        /// object per profile object in profile order. Each compiler object holds the object's
        /// compilable properties in design order, each converted according to its ReferenceType.
        /// The locals declared below are shared across all properties and objects. Only some cases
        /// reset them before use.
        /// </summary>
        private IBACnetCompilerInfo _buildCompilingInfo(IBACnetProfile bacnetProfile)
        {
            IBACnetCompilerInfo oCompilingInfo = null;
            IBACnetCompilerService oBACnetCompilingService = null;
            BACnetCompilerObject oBACNetCompilingObject = null;
            IBACnetCompilerProp oBACnetCompilingProp = null;
            IFXBACnetDeviceProperty oFXBACnetDevProp = null;
            IFXBACnetItemProperty oFXBACnetIttemProp = null;
            IFXBACnetObjectProperty oFXBACnetObjectProperty = null;
            IFXBACnetStatesProperty oFXBACnetStatesProperty = null;
            List<KeyValuePair<byte, string>> oStateList = null;
            CompileQualifiers oCompileQualifiers;
            Boolean bExplictAck = false;
            Boolean bVolatile = false;
            byte bValue = 0;
            uint uiIdentifier = 0;
            ushort sType = 0;
            string sValue = string.Empty;
            string sReference = string.Empty;

            //Compiling info
            oCompilingInfo = new BACnetCompilerInfo(AREA_VERSION);

            //Compiling Services
            oBACnetCompilingService = new BACnetCompilerService();
            // The single service entry carries two one-byte UInt8 constants, at CDB orders 0x00
            // and 0x01.
            oBACnetCompilingService.Properties.Add(new BACnetCompilerPropConst(0x00, 0x01, "16", eDataType.UInt8));
            oBACnetCompilingService.Properties.Add(new BACnetCompilerPropConst(0x01, 0x01, "0", eDataType.UInt8));
            oCompilingInfo.Services.Add(oBACnetCompilingService);

            //compilin Objects
            foreach (IFXBACnetObject oBACnetObj in bacnetProfile.FXBACnetObjs)
            {
                // The object's type, identifier and name go into the compiler object's
                // constructor. Its first argument is a fixed zero.
                oBACNetCompilingObject = new BACnetCompilerObject(0x00, Convert.ToUInt16(oBACnetObj.Type),
                    Convert.ToUInt32(oBACnetObj.Identifier), oBACnetObj.Name);

                foreach (FXBACnetProperty oBACnetProperty in oBACnetObj.DesignProperties)
                {
                    oCompileQualifiers = oBACnetProperty.CompileQualifiers;
                    // A property is compiled only when its qualifiers ask for it. ObjectName,
                    // ObjectType and ObjectIdentifier are always left out here, because the
                    // compiler object already received those three values in its constructor.
                    if (oCompileQualifiers.ToBeCompiled &&
                        oBACnetProperty.BACnetPropertyIdentifier != Convert.ToInt32(eBACnetPropertyIdentifier.ObjectName) &&
                        oBACnetProperty.BACnetPropertyIdentifier != Convert.ToInt32(eBACnetPropertyIdentifier.ObjectType) &&
                        oBACnetProperty.BACnetPropertyIdentifier != Convert.ToInt32(eBACnetPropertyIdentifier.ObjectIdentifier))
                    {
                        // The reference type chosen in the profile's compile qualifiers decides
                        // which compiler property class is built and which source values it reads.
                        switch (oBACnetProperty.CompileQualifiers.ReferenceType)
                        {
                            // Constant: normally uses the entered value. A device property whose
                            // ApplicationOverride is false takes the profile default instead. CDB
                            // order, length and the mapped data type all come from the qualifiers.
                            case BACnetPropertyReferenceType.Constant:
                                sValue = oBACnetProperty.Value.Value;
                                if (oBACnetProperty is IFXBACnetDeviceProperty)
                                {
                                    oFXBACnetDevProp = (IFXBACnetDeviceProperty)oBACnetProperty;
                                    if (!oFXBACnetDevProp.ApplicationOverride)//apply profile only when not override !
                                        sValue = oBACnetProperty.Value.Default;
                                }
                                oBACnetCompilingProp = new BACnetCompilerPropConst(Convert.ToUInt16(oCompileQualifiers.CDBOrder),
                                    Convert.ToUInt16(oCompileQualifiers.Length), sValue, _getPropertyValueType(oCompileQualifiers.ValueType));
                                break;
                            // ObjectIdConstant: encodes the referenced object's type and
                            // identifier. When no object is referenced, both fields are set to
                            // their maximum values, UInt16.MaxValue and UInt32.MaxValue.
                            case BACnetPropertyReferenceType.ObjectIdConstant:
                                uiIdentifier = UInt32.MaxValue;
                                sType = UInt16.MaxValue;

                                oFXBACnetObjectProperty = (IFXBACnetObjectProperty)oBACnetProperty;
                                if (oFXBACnetObjectProperty.BACnetObject != null)
                                {
                                    uiIdentifier = Convert.ToUInt32(oFXBACnetObjectProperty.BACnetObject.Identifier);
                                    sType = Convert.ToUInt16(oFXBACnetObjectProperty.BACnetObject.Type);
                                }
                                oBACnetCompilingProp = new BACnetCompilerPropObjectID(Convert.ToUInt16(oCompileQualifiers.CDBOrder),
                                    sType, uiIdentifier);
                                break;
                            // ObjectPropertyIdConstant: encodes the referenced object's type and
                            // identifier together with the PresentValue property identifier.
                            case BACnetPropertyReferenceType.ObjectPropertyIdConstant:
                                oFXBACnetObjectProperty = (IFXBACnetObjectProperty)oBACnetProperty;
                                if (oFXBACnetObjectProperty.BACnetObject != null)
                                {
                                    uiIdentifier = Convert.ToUInt32(oFXBACnetObjectProperty.BACnetObject.Identifier);
                                    sType = Convert.ToUInt16(oFXBACnetObjectProperty.BACnetObject.Type);
                                }
                                oBACnetCompilingProp = new BACnetCompilerPropObjectIDListObjRef(Convert.ToUInt16(oCompileQualifiers.CDBOrder), 
                                    Convert.ToUInt16(sType), Convert.ToUInt32(uiIdentifier),Convert.ToUInt16(eBACnetPropertyIdentifier.PresentValue));
                                break;
                            // EventFlagsConstant: reads this object's ObjectPropertyReference
                            // property to find the referenced object. That object's PresentValue
                            // item must be an IFXBACnetEvent, otherwise the cast throws. Any
                            // missing link along this chain throws NullReferenceException.
                            case BACnetPropertyReferenceType.EventFlagsConstant:
                                oFXBACnetObjectProperty = (IFXBACnetObjectProperty)oBACnetProperty.Parent.
                                    GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference);

                                IFXBACnetObject oReferenceObject = oFXBACnetObjectProperty.BACnetObject;

                                IFXBACnetItemProperty oFXBACnetStateItemProp = (IFXBACnetItemProperty)oReferenceObject
                                    .GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                                IFXBACnetEvent oReferenceEvent = (IFXBACnetEvent)oFXBACnetStateItemProp.Item;

                                // The EventEnable value is passed in the notification-class
                                // position. Like NotifyType, it must be integer text from 0 to
                                // 255, otherwise Convert.ToByte throws FormatException or
                                // OverflowException.
                                byte bNotificationClass = Convert.ToByte(oBACnetObj.GetPropertyById(eBACnetPropertyIdentifier.EventEnable).Value.Value);
                                byte bNotifyType = Convert.ToByte(oBACnetObj.GetPropertyById(
                                    eBACnetPropertyIdentifier.NotifyType).Value.Value);
                                // The explicit-ack byte comes from the referenced event's
                                // AckRequired setting, not from this object.
                                byte bExplicitAck = Convert.ToByte(oReferenceEvent.AckRequired);

                                oBACnetCompilingProp = new BACnetCompilerPropEventFlags(Convert.ToUInt16(oCompileQualifiers.CDBOrder), 
                                    bNotificationClass, bExplicitAck, bNotifyType);
                                break;
                            // HwFlagsConstant: the flag starts false on every use, so a value from
                            // an earlier object cannot carry over.
                            case BACnetPropertyReferenceType.HwFlagsConstant:
                                bExplictAck = false;
                                FXBACnetProperty oVolatileProp = oBACnetObj.GetPropertyById(eBACnetPropertyIdentifier.OutOfService);

                                // The flag is set only when OutOfService is linked to an item and
                                // its value, parsed as an integer, is non-zero. For example, "1"
                                // parses to 1, is negated to -1 and converts to true, while "0"
                                // converts to false. Text that is not an integer throws
                                // FormatException.
                                if (((IFXBACnetItemProperty)oVolatileProp).Item != null && Convert.ToBoolean(-Convert.ToInt32(oVolatileProp.Value.Value)))
                                    bExplictAck = true;

                                oBACnetCompilingProp = new BACnetCompilerPropHwObjFlags(Convert.ToUInt16(oBACnetProperty.CompileQualifiers.CDBOrder), bExplictAck);
                                break;
                            // SA: chooses the value or the device default by the same rule as
                            // Constant, then passes only the CDB order and that string.
                            case BACnetPropertyReferenceType.SA:
                                sValue = oBACnetProperty.Value.Value;
                                if (oBACnetProperty is IFXBACnetDeviceProperty)
                                {
                                    oFXBACnetDevProp = (IFXBACnetDeviceProperty)oBACnetProperty;
                                    if (!oFXBACnetDevProp.ApplicationOverride)//apply profile only when not override !
                                        sValue = oBACnetProperty.Value.Default;
                                }
                                oBACnetCompilingProp = new BACnetCompilerPropSA(Convert.ToUInt16(oBACnetProperty.CompileQualifiers.CDBOrder),sValue);
                                break;
                            // SVA: always passes the entered value with the qualifier length.
                            // Device defaults are never substituted here.
                            case BACnetPropertyReferenceType.SVA:
                                oBACnetCompilingProp = new BACnetCompilerPropSVA(Convert.ToUInt16(oBACnetProperty.CompileQualifiers.CDBOrder),
                                    oBACnetProperty.Value.Value, Convert.ToUInt16(oCompileQualifiers.Length));
                                break;
                            // MSA: each state becomes a (byte value, name) pair, kept in the
                            // profile's state order. A state value above 255 makes Convert.ToByte
                            // throw OverflowException.
                            case BACnetPropertyReferenceType.MSA:
                                oFXBACnetStatesProperty = (IFXBACnetStatesProperty)oBACnetProperty;
                                oStateList = new List<KeyValuePair<byte, string>>();
                                foreach (IState oInfo in oFXBACnetStatesProperty.States)
                                    oStateList.Add(new KeyValuePair<byte, string>(Convert.ToByte(oInfo.Value), oInfo.Name));
                                oBACnetCompilingProp = new BACnetCompilerPropMSA(Convert.ToUInt16(oBACnetProperty.CompileQualifiers.CDBOrder), oStateList);
                                break;
                            case BACnetPropertyReferenceType.VA:
                                // A states property under VA becomes a notification-priority
                                // property. It is built from the values of the first and second
                                // states, with zero in the middle argument, so at least two states
                                // must exist.
                                if (oBACnetProperty is IFXBACnetStatesProperty)
                                {
                                    oFXBACnetStatesProperty = (IFXBACnetStatesProperty)oBACnetProperty;
                                    oBACnetCompilingProp = new BACnetCompilerPropNotificationPrio(Convert.ToUInt16(oBACnetProperty.CompileQualifiers.CDBOrder),
                                        Convert.ToByte(oFXBACnetStatesProperty.States[0].Value), 0, Convert.ToByte(oFXBACnetStatesProperty.States[1].Value));
                                }
                                else
                                {
                                    // Any other VA property chooses the value or the device
                                    // default by the same rule as Constant, and is built with the
                                    // mapped data type.
                                    sValue = oBACnetProperty.Value.Value;
                                    if (oBACnetProperty is IFXBACnetDeviceProperty)
                                    {
                                        oFXBACnetDevProp = (IFXBACnetDeviceProperty)oBACnetProperty;
                                        if (!oFXBACnetDevProp.ApplicationOverride)//apply profile only when not override !
                                            sValue = oBACnetProperty.Value.Default;
                                    }
                                    oBACnetCompilingProp = new BACnetCompilerPropVA(Convert.ToUInt16(oCompileQualifiers.CDBOrder), sValue, _getPropertyValueType(oCompileQualifiers.ValueType));
                                }
                                break;
                            // FXReference: every use starts from reference "0000", factor 0 and
                            // non-volatile. These defaults are what gets compiled when there is no
                            // linked item or the link is not active.
                            case BACnetPropertyReferenceType.FXReference:
                                // Get the value
                                bValue = 0;
                                sReference = "0000";
                                bVolatile = false;
                                IFXBACnetNetworkItem oLinkedNetItem = null;

                                oFXBACnetIttemProp = (IFXBACnetItemProperty)oBACnetProperty;
                                if (oFXBACnetIttemProp.Item != null)
                                {
                                    // The linked network item is either the property's item itself
                                    // or, for an event, the event's RelatedItem.
                                    if (oFXBACnetIttemProp.Item is IFXBACnetNetworkItem)
                                        oLinkedNetItem = (IFXBACnetNetworkItem)oFXBACnetIttemProp.Item;
                                    else if (oFXBACnetIttemProp.Item is IFXBACnetEvent)
                                        oLinkedNetItem = (IFXBACnetNetworkItem)((IFXBACnetEvent)oFXBACnetIttemProp.Item).RelatedItem;

                                    // The reference and factor are filled in only when the link is
                                    // explicit or the property value parses to a non-zero integer
                                    // (for example "1" gives -1, which converts to true).
                                    if (oFXBACnetIttemProp.IsExplicitLink ||
                                        Convert.ToBoolean(-Convert.ToInt32(oBACnetProperty.Value.Value)))
                                    {
                                        //on recupere la reference source du type dans le dictionarie de réferences compileur
                                        string sAppRef = m_References.GetApplicationReference(oLinkedNetItem.Key);
                                        // An empty reference string from the dictionary leaves the
                                        // default "0000" in place.
                                        if (sAppRef != "")
                                            sReference = sAppRef;

                                        // The factor comes from a type built from the linked
                                        // item's base type ID, not from the item's own declared
                                        // type.
                                        bValue = TypeBuilder.GetInstance().Build(oLinkedNetItem.BaseType.ID).TypeInfo.Factor;
                                    }

                                    // Software item properties always become PVswIO references,
                                    // with Commandable as the volatile flag. This check comes
                                    // before the Polarity check, so it takes precedence.
                                    if (oFXBACnetIttemProp is IFXSwBACnetItemProperty)
                                    {
                                        bVolatile = ((IFXSwBACnetItemProperty)oFXBACnetIttemProp).Commandable;
                                        oBACnetCompilingProp = new BACnetCompilerPropRefPVswIO(Convert.ToUInt16(oBACnetProperty.CompileQualifiers.CDBOrder), sReference, bValue, bVolatile);
                                    }
                                    else if (oBACnetProperty.BACnetPropertyIdentifier == Convert.ToInt32(eBACnetPropertyIdentifier.Polarity))
                                    {
                                        // A linked Polarity property is compiled as a reference
                                        // only when its value parses to a non-zero integer.
                                        // Otherwise it becomes the constant "0".
                                        if (Convert.ToBoolean(-Convert.ToInt32(oBACnetProperty.Value.Value)))
                                            oBACnetCompilingProp = new BACnetCompilerPropPolarity(new BACnetCompilerPropRef(Convert.ToUInt16(oCompileQualifiers.CDBOrder), sReference, bValue));
                                        else
                                            oBACnetCompilingProp = new BACnetCompilerPropPolarity(Convert.ToUInt16(oCompileQualifiers.CDBOrder), "0");
                                    }
                                    else
                                        oBACnetCompilingProp = new BACnetCompilerPropRef(Convert.ToUInt16(oCompileQualifiers.CDBOrder), sReference, bValue);
                                }
                                else if (oBACnetProperty.BACnetPropertyIdentifier == Convert.ToInt32(eBACnetPropertyIdentifier.Polarity))
                                {
                                    oBACnetCompilingProp = new BACnetCompilerPropPolarity(Convert.ToUInt16(oCompileQualifiers.CDBOrder), "0");
                                }
                                else
                                {
                                    oBACnetCompilingProp = new BACnetCompilerPropRef(Convert.ToUInt16(oCompileQualifiers.CDBOrder), sReference, bValue);
                                }

                                break;
                        }

                        // The property built in this pass is appended, so properties keep the
                        // order of DesignProperties.
                        oBACNetCompilingObject.Properties.Add(oBACnetCompilingProp);
                    }
                }
                // The object is added to the compiler info only after all of its properties have
                // been processed.
                oCompilingInfo.BACnetObjects.Add(oBACNetCompilingObject);
            }
            return oCompilingInfo;
        }

        /// <summary>
        /// Get the corresponding type between the protocol BACnet type and the FX Compilation BACnet type
        /// </summary>
        /// <param name="valueType">BACnet type</param>
        /// <returns></returns>
        private eDataType _getPropertyValueType(BACnetTypes valueType)
        {
            eDataType oType;

            // Enum shares the one-byte UInt8 data type with UInt8. Any BACnet type not listed here
            // throws, which stops the whole translation.
            switch (valueType)
            {
                case BACnetTypes.UInt8:
                    oType = eDataType.UInt8;
                    break;
                case BACnetTypes.Enum:
                    oType = eDataType.UInt8;
                    break;
                case BACnetTypes.UInt16:
                    oType = eDataType.UInt16;
                    break;
                case BACnetTypes.Float:
                    oType = eDataType.Float;
                    break;
                case BACnetTypes.UInt32:
                    oType = eDataType.UInt32;
                    break;
                case BACnetTypes.String:
                    oType = eDataType.String;
                    break;

                default:
                    throw new Exception("Property type not managed");
            }

            return oType;
        }
    }
}
