/*
 * Keeps the catalogue of BACnet object kinds for FX profiles and reconciles a profile's objects
 * with the items of an application or a network profile. The constructor reads object templates
 * from the BACnet configuration XML and registers, by reflection, every exported class of the
 * FXObjects namespace under its object-type number, so _getObject can hand out fresh initialized
 * instances. An items supplier must be built first, through BuildItemsSupplier or Synchronize,
 * because _synchronizeItem links properties only through that shared supplier and fails every link
 * while it is null. _synchronize then drops objects whose items cannot be linked. It adds or
 * reuses notification classes, schedule companions and calendars, names the device object at index
 * 0 and appends two File objects.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Xml;

using JALBERIO.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;

using JALBERIO.FX.Profiles.BACnet.Interfaces;

using JALBERIO.BACnet.Core;

using Type = System.Type;

namespace JALBERIO.FX.Profiles.BACnet
{
    /// <summary>
    /// One instance holds a single items supplier at a time, so Update, Load and the obsolete
    /// Synchronize link against whichever supplier was built last.
    /// </summary>
    public class BACnetProfileManager : IBACnetProfileManager, IProtocolSynchronizer<IApplication>
    {
        /// <summary>
        /// Only exported types whose namespace equals this string exactly are registered; classes
        /// in nested namespaces are not picked up.
        /// </summary>
        private const string FX_OBJECTS_NAMESPACE = "JALBERIO.FX.Profiles.BACnet.FXObjects";

        /// <summary>
        /// Name of the element directly under the configuration root that holds one child element
        /// per template; the four attribute names below are read from each child.
        /// </summary>
        private const string XML_EL_TEMPLATES = "Templates";
        private const string XML_AT_TMPL_NAME = "Name";
        private const string XML_AT_TMPL_ID = "Id";
        private const string XML_AT_TMPL_MAKEABLE = "Makeable";
        private const string XML_AT_TMPL_ICON = "Icon";

        /// <summary>
        /// Filled once by the constructor and handed out by reference through GetObjsTemplate.
        /// </summary>
        private List<IBACnetObjTemplate> _templateList;

        /// <summary>
        /// Produces the argument passed to each object's Init from the object's base type; it is
        /// called again for every instance created.
        /// </summary>
        private CoreGenerator _generator = new CoreGenerator();
        /// <summary>
        /// Maps the ObjectType property value of each FX object class to that class; _getObject
        /// looks entries up with the decimal string of the enum's integer value.
        /// </summary>
        private Hashtable _ObjsModel = new Hashtable();
        /// <summary>
        /// Shared supplier used by every link step; each BuildItemsSupplier call replaces it.
        /// </summary>
        private BACnetItemsSupplier _bacItemsSup;
        /// <summary>
        /// Only stored and returned through the interface property; synchronizing reads the
        /// profile's own MeasureSystem instead.
        /// </summary>
        private MeasureSystem _measureSystem;

        public BACnetProfileManager()
        {
            // Templates are read before the object model is built; an exception from either, such
            // as a missing configuration file, leaves the constructor unfinished.
            _BuildObjectsTemplate();
            _BuildObjectsModel();
        }

        private void _BuildObjectsTemplate()
        {
            string file = DBConnections.GetInstance().BACnetConfigurationFile;
            XmlDocument bacDoc = new XmlDocument();
            bacDoc.Load(file);
            // The Templates element must sit directly under the document root; when it is absent,
            // SelectSingleNode returns null and the loop below throws.
            XmlElement tmplRoot = (XmlElement)bacDoc.DocumentElement.SelectSingleNode(XML_EL_TEMPLATES);

            _templateList = new List<IBACnetObjTemplate>();

            foreach (XmlNode node in tmplRoot.ChildNodes)
            {
                // Comment nodes are skipped; every other child needs all four attributes, since a
                // missing one makes GetNamedItem return null and the Value read throw.
                if (node.NodeType != XmlNodeType.Comment)
                {
                    string Name = node.Attributes.GetNamedItem(XML_AT_TMPL_NAME).Value;
                    // The Id text is parsed as an integer and cast straight to the enum, with no
                    // check that it names a member.
                    eBACnetObjectTypes Type = (eBACnetObjectTypes)Convert.ToInt32(node.Attributes.GetNamedItem(XML_AT_TMPL_ID).Value);
                    // The integer is negated, and then any non-zero value is true: "-1" gives 1
                    // and true, "0" gives false, "1" gives -1 and true. Non-numeric text throws
                    // FormatException.
                    bool Makeable = Convert.ToBoolean(-Convert.ToInt32(node.Attributes.GetNamedItem(XML_AT_TMPL_MAKEABLE).Value));
                    string Icon = node.Attributes.GetNamedItem(XML_AT_TMPL_ICON).Value;
                    BACnetObjTemplate tmpl = new BACnetObjTemplate(Name, Type, Icon, Makeable);

                    _templateList.Add(tmpl);
                }
            }
        }

        private void _BuildObjectsModel()
        {
            // GetExportedTypes returns only public types, so a non-public class in the namespace
            // is never registered.
            Type[] typesArray = Assembly.GetExecutingAssembly().GetExportedTypes();

            foreach (Type type in typesArray)
            {
                if (type.Namespace == FX_OBJECTS_NAMESPACE)
                {
                    Type SuperType = type.BaseType;
                    // Each class needs a public parameterless constructor and must derive from
                    // BACnetObject, or the cast fails.
                    BACnetObject obj = (BACnetObject)Activator.CreateInstance(type);
                    // Init is called by name through reflection with the generator output for the
                    // base type; this instance exists only to read its ObjectType.
                    obj.GetType().InvokeMember("Init",
                                                BindingFlags.InvokeMethod, null, obj, new object[] { _generator.Generate(SuperType) });
                    // Hashtable.Add throws ArgumentException on a repeated key, so two classes
                    // reporting the same object type stop the constructor.
                    _ObjsModel.Add((obj.ObjectType as BACnetProperty).Value, obj.GetType());

                }
            }
        }

        private BACnetObject _getObject(eBACnetObjectTypes objType)
        {
            // The key is the enum's integer as text; for example, a value of 8 is looked up as
            // "8".
            string key = Convert.ToString((int)objType);

            if (_ObjsModel.ContainsKey(key))
            {
                Type type = (Type)_ObjsModel[key];
                // Each call creates and initializes a new instance, so no two callers ever share
                // an object.
                BACnetObject obj = (BACnetObject)Activator.CreateInstance(type);
                obj.GetType().InvokeMember("Init",
                                                BindingFlags.InvokeMethod, null, obj, new object[] { _generator.Generate(type.BaseType) });

                return obj;
            }

            // Types with no registered class give null, and CreateObject and Load pass that on.
            return null;
        }

        private void _synchronize(IBACnetProfile profile, IApplication application)
        {
            // Only the first device application's device name is used; an empty DeviceApplications
            // list throws here.
            _synchronize(profile, application.Name, application.DeviceApplications[0].Device.Name);
        }

        private void _synchronize(IBACnetProfile profile, string appName, string deviceName)
        {
            IFXBACnetObject newBacnetObject = null;
            FXBACnetProperty strValue = null;
            bool everyThingSynchronized = true;
            FXBACnetProperty fxBacProperty = null;
            FXBACnetProperty refProperty = null;
            FXBACnetProperty objRefProperty = null;
            IType type = null;

            // Each pass walks the objects until one fails to link. That object is removed, and
            // break leaves the foreach because the collection has just changed. The do loop
            // repeats until a whole pass removes nothing. Kinds that never set the flag (Command,
            // Device, Averaging and unlisted kinds) keep the true value left by the previous
            // object.
            do
            {
                everyThingSynchronized = true;
                // STEP 1 : retrive Objects Item from database and assign related item to field
                foreach (IFXBACnetObject obj in profile.FXBACnetObjs)
                {
                    switch (obj.Type)
                    {
                        // item mapped on "present value" property 
                        case eBACnetObjectTypes.AI:
                        case eBACnetObjectTypes.AO:
                        case eBACnetObjectTypes.BI:
                        case eBACnetObjectTypes.BO:
                        case eBACnetObjectTypes.Calendar:
                        case eBACnetObjectTypes.Schedule:
                            // The present value is linked as an extended item, so its key must
                            // also have object info in the supplier.
                            fxBacProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as FXBACnetProperty;
                            everyThingSynchronized = _synchronizeItem(fxBacProperty, true, false);
                            if (obj.Type == eBACnetObjectTypes.Schedule)
                            {
                                fxBacProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule) as FXBACnetProperty;
                                everyThingSynchronized = everyThingSynchronized && _synchronizeItem(fxBacProperty, false, false);

                                // The value of this reference property holds the related object's
                                // identifier, and ObjType holds its type.
                                objRefProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences) as FXBACnetProperty;

                                IFXBACnetObject objRef = profile.GetObject(Convert.ToInt32(objRefProperty.Value.Value), (objRefProperty as FXBACnetObjectProperty).ObjType);

                                // On success, the reference is linked and the related object's
                                // present value is linked as an extended item. That result is
                                // ignored, so the related object is not dropped here. On failure,
                                // the related object is removed before the schedule itself is
                                // removed below.
                                if (everyThingSynchronized)
                                {
                                    (objRefProperty as IFXBACnetObjectProperty).BACnetObject = objRef;

                                    if (objRef != null)
                                    {
                                        fxBacProperty = objRef.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as FXBACnetProperty;
                                        _synchronizeItem(fxBacProperty, true, false);
                                    }
                                }
                                else if (objRef != null)
                                    profile.RemoveObject(objRef);
                            }
                            break;

                        case eBACnetObjectTypes.AV:
                            fxBacProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as FXBACnetProperty;
                            everyThingSynchronized = _synchronizeItem(fxBacProperty, false, false);
                            if (everyThingSynchronized)
                            {
                                // An AV is kept only when its item type is numeric.
                                type = ((fxBacProperty as IFXBACnetItemProperty).Item as IFXBACnetNetworkItem).Type;
                                if (!(type is INumericType)) everyThingSynchronized = false;
                            }
                            break;

                        // synchronize boolean state
                        case eBACnetObjectTypes.BV:
                            fxBacProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as FXBACnetProperty;
                            // A BV that BelongsToObject reports as part of a Schedule is left as
                            // it is, with the flag still true. This keeps it out of the two-state
                            // rule below, so a three-state BV made by _buildScheduleRelatedObject
                            // is not dropped.
                            bool isBelonging = (profile as BACnetProfile).BelongsToObject(eBACnetObjectTypes.Schedule, obj.Identifier, obj.Type);
                            if (isBelonging == false)
                            {
                                everyThingSynchronized = _synchronizeItem(fxBacProperty, false, false);
                                if (everyThingSynchronized)
                                {
                                    IFXBACnetNetworkItem item = (fxBacProperty as IFXBACnetItemProperty).Item as IFXBACnetNetworkItem;
                                    type = item.Type;
                                    // A BV is kept only when the item type is an enum with at most
                                    // two states and the item is Permanent; an item with three
                                    // states removes the object.
                                    if (!(type is IEnumType) || (type as IEnumType).States.Count > 2 || item.Permanent == false) everyThingSynchronized = false;
                                }
                            }
                            break;

                        // synchronize multi state
                        case eBACnetObjectTypes.MSV:
                            fxBacProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as FXBACnetProperty;

                            // Despite the variable name, an MSV is skipped when it belongs to an
                            // EventEnrollment or to a Schedule.
                            bool isBelongingToSchedule = (profile as BACnetProfile).BelongsToObject(eBACnetObjectTypes.EventEnrollment, obj.Identifier, obj.Type);
                            isBelongingToSchedule = isBelongingToSchedule || (profile as BACnetProfile).BelongsToObject(eBACnetObjectTypes.Schedule, obj.Identifier, obj.Type);

                            if (isBelongingToSchedule == false)
                            {
                                everyThingSynchronized = _synchronizeItem(fxBacProperty, false, false);
                                if (everyThingSynchronized)
                                {
                                    type = ((fxBacProperty as IFXBACnetItemProperty).Item as IFXBACnetNetworkItem).Type;
                                    // An MSV accepts an enum type with any number of states.
                                    if (!(type is IEnumType)) everyThingSynchronized = false;
                                }
                            }
                            break;

                        case eBACnetObjectTypes.EventEnrollment:
                            // The enrollment's reference value holds the identifier of an MSV; the
                            // variable named schedule holds that MSV.
                            fxBacProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference) as FXBACnetProperty;
                            // step 1 : reference item must be synchronized
                            IFXBACnetObject schedule = profile.GetObject(Convert.ToInt32(fxBacProperty.Value.Value), eBACnetObjectTypes.MSV);
                            if (schedule != null)
                            {
                                refProperty = schedule.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as FXBACnetProperty;
                                // The MSV's present value is looked up in the supplier's event
                                // dictionary, not its item dictionary. On failure both the MSV and
                                // the enrollment are removed; when the MSV is missing, only the
                                // enrollment goes.
                                everyThingSynchronized = _synchronizeItem(refProperty, false, true);
                                if (everyThingSynchronized)
                                    (fxBacProperty as IFXBACnetObjectProperty).BACnetObject = schedule;
                                else
                                {
                                    profile.RemoveObject(schedule);
                                    everyThingSynchronized = false;
                                }
                            }
                            else
                            {
                                everyThingSynchronized = false;
                            }
                            break;

                        // File objects are taken out here; the two files are added again at
                        // the end.
                        case eBACnetObjectTypes.File:
                            // Every File met forces a restart, so a profile holding n files costs
                            // n extra passes before the rest is checked.
                            everyThingSynchronized = false;
                            break;

                        // Command, Device and Averaging objects are kept unchanged, without any
                        // linking.
                        case eBACnetObjectTypes.Command:
                            break;

                        case eBACnetObjectTypes.Device:
                            break;

                        case eBACnetObjectTypes.Averaging:
                            break;
                    }


                    // Objects that link refresh their properties from the supplier, and
                    // unit-dependent ones take the profile's measure system.
                    if (everyThingSynchronized)
                    {
                        obj.UpdateProperties(_bacItemsSup);
                        if (obj is IUoMDependentObject) (obj as IUoMDependentObject).SetUnitOfMeausure(profile.MeasureSystem);
                    }
                    else
                    {
                        profile.RemoveObject(obj);
                        break;
                    }
                }
            } while (everyThingSynchronized == false);
            // These run after the loop. By then each remaining enrollment's MSV exists and carries
            // a linked event, which the notification-class step reads. Each Schedule's present
            // value and weekly schedule items are linked too, which the schedule step reads.
            _synchronizeNotificationClasses(profile);
            _synchronizeSchedules(profile);

            // The device object is expected at index 0, where Load puts it.
            IFXBACnetObject device = profile.FXBACnetObjs[0];
            profile.RenameObject(appName, device);
            device.GetPropertyById(eBACnetPropertyIdentifier.ModelName).Value.Value = deviceName;
            device.UpdateProperties(_bacItemsSup);

            // Two file objects are added with file ids 199 and 200.
            newBacnetObject = (IFXBACnetObject)_getObject(eBACnetObjectTypes.File);
            profile.AddObject(newBacnetObject);
            // The FX-specific identifier is cast into the standard identifier enum to reach the
            // FILE_ID property; its value is stored as text.
            strValue = (FXBACnetProperty)newBacnetObject.GetPropertyById((eBACnetPropertyIdentifier)Items.eFXBACnetPropertyIdentifier.FILE_ID);
            strValue.Value.Value = 199.ToString();
            newBacnetObject.UpdateProperties(_bacItemsSup);

            // _getObject returns a new File object here, so the two files never share properties.
            newBacnetObject = (IFXBACnetObject)_getObject(eBACnetObjectTypes.File);
            profile.AddObject(newBacnetObject);
            strValue = (FXBACnetProperty)newBacnetObject.GetPropertyById((eBACnetPropertyIdentifier)Items.eFXBACnetPropertyIdentifier.FILE_ID);
            strValue.Value.Value = 200.ToString();
            newBacnetObject.UpdateProperties(_bacItemsSup);
        }

        /// <summary>
        /// Takes the key from the property's current text value, finds the matching supplier entry,
        /// stores it on the property and marks it linked. For example, a value of "abc" links only
        /// when the chosen dictionary holds "abc". For extended items, object info must also exist
        /// for "abc". Returns whether a link was made.
        /// </summary>
        private bool _synchronizeItem(FXBACnetProperty fxBacProperty, bool isExtendedItem, bool isEvent)
        {
            bool returnValue = false;
            Dictionary<string, IFXBACnetItem> dicItems = null;
            IFXBACnetItem item = null;
            IBACnetItemsSupplier bacItemsSup = _bacItemsSup;
            string key = fxBacProperty.Value.Value;

            // A null supplier or an empty key gives false and leaves the property's link
            // untouched.
            if (bacItemsSup == null || String.IsNullOrEmpty(key) == true)
                return false;

            if (isExtendedItem == true)
            {
                // Object info is checked first, then the items indexer is read; that indexer
                // throws KeyNotFoundException when info exists but the item does not.
                if (bacItemsSup.GetFXObjectInfo(key) != null)
                {
                    item = bacItemsSup.FXBACnetItems[key];
                    (fxBacProperty as IFXBACnetItemProperty).Item = item;
                    returnValue = true;
                }
            }
            else
            {
                // isEvent chooses the event dictionary only for non-extended items; the extended
                // branch ignores it.
                if (isEvent == true) dicItems = bacItemsSup.FXBACnetEvents;
                else dicItems = bacItemsSup.FXBACnetItems;
                if (dicItems.ContainsKey(key))
                {
                    item = dicItems[key];
                    (fxBacProperty as IFXBACnetItemProperty).Item = item;
                    returnValue = true;
                }
            }

            if (returnValue == true)
            {
                // The linked flag is set through the concrete FXBACnetEvent or FXBACnetItem type,
                // matching the dictionary the item came from.
                if (isEvent == true) (item as FXBACnetEvent).IsLinked = true;
                else (item as FXBACnetItem).IsLinked = true;
            }

            return returnValue;
        }

        /// <summary>
        /// Points each enrollment's NotificationClass property at one of two shared
        /// notification-class objects, chosen by whether its event requires acknowledgement. A
        /// missing class is created, and a class left unused is removed.
        /// </summary>
        private void _synchronizeNotificationClasses(IBACnetProfile profile)
        {
            bool everyThingSynchronized = false;
            IFXBACnetObject objRef = null;
            IFXBACnetObject nc128 = null;
            IFXBACnetObject nc0 = null;
            FXBACnetProperty evEnrRef = null;
            FXBACnetProperty evEnrRef2 = null;
            IFXBACnetEvent fxEnrollment = null;

            int counter128 = 0;
            int counter0 = 0;

            // Existing classes are found by their AckRequired value; either may be null.
            nc128 = _retriveNotificationClass(profile, eBACnetAckRequired.Required);
            nc0 = _retriveNotificationClass(profile, eBACnetAckRequired.NotRequired);

            do
            {
                everyThingSynchronized = true;
                foreach (IFXBACnetObject obj in profile.FXBACnetObjs)
                {
                    if (obj.Type == eBACnetObjectTypes.EventEnrollment)
                    {
                        evEnrRef = obj.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference) as FXBACnetProperty;
                        evEnrRef2 = obj.GetPropertyById(eBACnetPropertyIdentifier.NotificationClass) as FXBACnetProperty;
                        objRef = profile.GetObject(Convert.ToInt32(evEnrRef.Value.Value), eBACnetObjectTypes.MSV);

                        // This relies on the main loop: the MSV exists and its present value holds
                        // an IFXBACnetEvent.
                        fxEnrollment = (objRef.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as IFXBACnetItemProperty).Item as IFXBACnetEvent;

                        if (fxEnrollment.AckRequired == true)
                        {
                            // The counters are not reset between passes, so an enrollment can be
                            // counted more than once; they are only compared with zero.
                            counter128++;
                            if (nc128 != null) (evEnrRef2 as IFXBACnetObjectProperty).BACnetObject = nc128;
                            else
                            {
                                // The new class gets its AckRequired value before it is added.
                                // Break restarts the pass because the collection changed, and the
                                // next pass links this enrollment and the others to it.
                                nc128 = (IFXBACnetObject)_getObject(eBACnetObjectTypes.NotificationClass);
                                (nc128.GetPropertyById(eBACnetPropertyIdentifier.AckRequired)).Value.Value = Convert.ToString((int)eBACnetAckRequired.Required);
                                (evEnrRef2 as IFXBACnetObjectProperty).BACnetObject = nc128;
                                profile.AddObject(nc128);
                                profile.UpdateMappedObject(nc128);
                                everyThingSynchronized = false;
                                break;
                            }
                        }
                        else
                        {
                            counter0++;
                            if (nc0 != null) (evEnrRef2 as IFXBACnetObjectProperty).BACnetObject = nc0;
                            else
                            {
                                nc0 = (IFXBACnetObject)_getObject(eBACnetObjectTypes.NotificationClass);
                                (nc0.GetPropertyById(eBACnetPropertyIdentifier.AckRequired)).Value.Value = Convert.ToString((int)eBACnetAckRequired.NotRequired);
                                (evEnrRef2 as IFXBACnetObjectProperty).BACnetObject = nc0;
                                profile.AddObject(nc0);
                                profile.UpdateMappedObject(nc0);
                                everyThingSynchronized = false;
                                break;
                            }
                        }
                    }
                }
            } while (everyThingSynchronized == false);

            // At most one class is removed per call: an unused ack-required class is checked
            // first, and the not-required class is considered only when the first is not removed.
            if (nc128 != null && counter128 == 0) profile.RemoveObject(nc128);
            else if (nc0 != null && counter0 == 0) profile.RemoveObject(nc0);
        }

        /// <summary>
        /// Gives each Schedule its companion objects. The weekly-schedule item decides the role: a
        /// key equal to RefInputKey marks the primary, and one equal to RefAlternateEventKey marks
        /// the alternate. Any object added or removed restarts the pass until one pass changes
        /// nothing.
        /// </summary>
        private void _synchronizeSchedules(IBACnetProfile profile)
        {
            bool everyThingSynchronized = false;
            IFXBACnetObject calendar = null;
            IFXBACnetObject calendar2 = null;
            IFXBACnetItemProperty itemProperty = null;
            IFXBACnetItemExt itemPropertyState = null;
            IFXBACnetObjectProperty exceptionObjProp = null;
            IFXBACnetItemProperty calendarOutputProperty = null;
            IFXBACnetItemProperty calendarInputProperty = null;
            IFXBACnetObjectProperty calendarProp = null;
            IFXBACnetObjectProperty altCalendarProp = null;
            IFXBACnetItemProperty presentValueProperty = null;

            do
            {
                everyThingSynchronized = true;

                // STEP 1 : retrieve Objects Item from database and assign related item to field
                foreach (IFXBACnetObject obj in profile.FXBACnetObjs)
                {
                    if (obj.Type == eBACnetObjectTypes.Schedule)
                    {
                        itemProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule) as IFXBACnetItemProperty;
                        presentValueProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as IFXBACnetItemProperty;
                        // The present-value item must carry scheduler object info; it supplies the
                        // keys and flags used below.
                        itemPropertyState = (presentValueProperty.Item) as IFXBACnetItemExt;
                        var schedulerInfo = itemPropertyState.ObjectInfo as IFXSchedulerObjectInfo;
                        if (itemProperty.Item.Key == schedulerInfo.RefInputKey)
                        {
                            exceptionObjProp = obj.GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences) as IFXBACnetObjectProperty;
                            // A primary without a related object gets a new BV or MSV, mapped in
                            // the profile, and the pass restarts.
                            if (exceptionObjProp.BACnetObject == null)
                            {
                                // Build related item
                                exceptionObjProp.BACnetObject = _buildScheduleRelatedObject(profile, obj);
                                profile.UpdateMappedObject(exceptionObjProp.BACnetObject);
                                everyThingSynchronized = false;
                                break;
                            }
                            else
                            {
                                IFXBACnetObject altObj = _retriveAlternateSchedule(profile, schedulerInfo);
                                // An alternate schedule is created only when the info asks for
                                // one. It shares the primary's present-value item and takes its
                                // weekly schedule from the alternate key; that indexer throws if
                                // the key is absent.
                                if (altObj == null && schedulerInfo.IsRefExceptionDayConnected == true && String.IsNullOrEmpty(schedulerInfo.RefAlternateEventKey) == false)
                                {
                                    // create new object because informations stored in database impose it
                                    altObj = (IFXBACnetObject)_getObject(eBACnetObjectTypes.Schedule);
                                    
                                    calendarInputProperty = altObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as IFXBACnetItemProperty;
                                    calendarInputProperty.Item = presentValueProperty.Item;
                                    calendarOutputProperty = altObj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule) as IFXBACnetItemProperty;
                                    calendarOutputProperty.Item = ((IBACnetItemsSupplier)_bacItemsSup).FXBACnetItems[schedulerInfo.RefAlternateEventKey];
                                    profile.AddObject(altObj);
                                    profile.UpdateMappedObject(altObj);
                                    everyThingSynchronized = false;
                                    break;
                                }
                                else if (altObj != null)
                                {
                                    // In this case we need to erase the linked properties 
                                    if (schedulerInfo.IsRefExceptionDayConnected == false || String.IsNullOrEmpty(schedulerInfo.RefAlternateEventKey) == true)
                                    {
                                        exceptionObjProp = altObj.GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences) as IFXBACnetObjectProperty;
                                        exceptionObjProp.BACnetObject = null;
                                        profile.RemoveObject(altObj);
                                        everyThingSynchronized = false;
                                        break;
                                    }
                                }

                                // The primary's reference is non-null on this path, so
                                // _buildScheduleRelatedObject returns that same object, and a kept
                                // alternate ends up sharing the primary's related object.
                                if (altObj != null)
                                {
                                    exceptionObjProp = altObj.GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences) as IFXBACnetObjectProperty;
                                    if (exceptionObjProp.BACnetObject == null)
                                        exceptionObjProp.BACnetObject = _buildScheduleRelatedObject(profile, obj);
                                }
                            }
                        }

                        calendarProp = obj.GetPropertyById(eBACnetPropertyIdentifier.HolidayCalendar) as IFXBACnetObjectProperty;
                        altCalendarProp = obj.GetPropertyById(eBACnetPropertyIdentifier.AlternateCalendar) as IFXBACnetObjectProperty;

                        // relate 1  to calendars if necessary
                        if (itemProperty.Item.Key == schedulerInfo.RefInputKey && schedulerInfo.IsRefExceptionDayConnected == true)
                        {
                            calendar = _retriveCalendar(profile, eBACnetCalendarType.Holiday);
                            if (calendar != null)
                                calendarProp.BACnetObject = calendar;
                            else
                            {
                                _addCalendarsToProfile(profile);
                                everyThingSynchronized = false;
                                break;
                            }
                            continue;
                        }

                        // relate 2 to calendar2 if necessary
                        if (itemProperty.Item.Key == schedulerInfo.RefAlternateEventKey && schedulerInfo.IsRefExceptionDayConnected == true)
                        {
                            calendar2 = _retriveCalendar(profile, eBACnetCalendarType.Alternate);
                            if (calendar2 != null)
                                altCalendarProp.BACnetObject = calendar2;
                            else
                            {
                                _addCalendarsToProfile(profile);
                                everyThingSynchronized = false;
                                break;
                            }
                        }
                    }
                }
            } while (everyThingSynchronized == false);
        }

        /// <summary>
        /// Returns the first notification class whose AckRequired text, read as an integer, equals
        /// ackMode, or null when there is none.
        /// </summary>
        private IFXBACnetObject _retriveNotificationClass(IBACnetProfile profile, eBACnetAckRequired ackMode)
        {
            foreach (IFXBACnetObject obj in profile.FXBACnetObjs)
            {
                if (obj.Type == eBACnetObjectTypes.NotificationClass && Convert.ToInt32(obj.GetPropertyById(eBACnetPropertyIdentifier.AckRequired).Value.Value) == (int)ackMode)
                    return obj;
            }

            return null;
        }

        /// <summary>
        /// Returns the first Schedule whose weekly-schedule item key equals the info's
        /// RefAlternateEventKey, or null.
        /// </summary>
        private IFXBACnetObject _retriveAlternateSchedule(IBACnetProfile profile, IFXSchedulerObjectInfo schedulerInfo)
        {
            IFXBACnetItemProperty itemProperty = null;

            foreach (IFXBACnetObject obj in profile.FXBACnetObjs)
            {
                if (obj.Type == eBACnetObjectTypes.Schedule)
                {
                    itemProperty = obj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule) as IFXBACnetItemProperty;
                    if (itemProperty.Item.Key == schedulerInfo.RefAlternateEventKey)
                        return obj;
                }
            }

            return null;
        }

        /// <summary>
        /// Returns the first Calendar whose CalendarType, read as an integer, equals calendarType,
        /// or null.
        /// </summary>
        private IFXBACnetObject _retriveCalendar(IBACnetProfile profile, eBACnetCalendarType calendarType)
        {
            foreach (IFXBACnetObject obj in profile.FXBACnetObjs)
            {
                if (obj.Type == eBACnetObjectTypes.Calendar && Convert.ToInt32(obj.GetPropertyById(eBACnetPropertyIdentifier.CalendarType).Value.Value) == (int)calendarType)
                    return obj;
            }

            return null;
        }

        // if not existing new object is created
        private IFXBACnetObject _buildScheduleRelatedObject(IBACnetProfile profile, IFXBACnetObject schedule)
        {
            IFXBACnetObject relatedObject = null;
            IFXBACnetItemProperty scheduleOutputProp = null;
            IFXBACnetObjectProperty scheduleInputProp = null;

            // Build related item
            scheduleInputProp = schedule.GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences) as IFXBACnetObjectProperty;
            relatedObject = scheduleInputProp.BACnetObject;

            if (relatedObject == null)
            {
                scheduleOutputProp = schedule.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as IFXBACnetItemProperty;
                if (((scheduleOutputProp.Item as IFXBACnetNetworkItem).Type as IEnumType).States.Count <= 3) relatedObject = (IFXBACnetObject)_getObject(eBACnetObjectTypes.BV);
                else relatedObject = (IFXBACnetObject)_getObject(eBACnetObjectTypes.MSV);
                (relatedObject.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as IFXBACnetItemProperty).Item = scheduleOutputProp.Item;
                // The present value's text is set to the item key so later _synchronizeItem calls
                // can find the item by that key.
                relatedObject.GetPropertyById(eBACnetPropertyIdentifier.PresentValue).Value.Value = scheduleOutputProp.Item.Key;
                relatedObject.UpdateProperties(_bacItemsSup);
                profile.AddObject(relatedObject);
            }

            return relatedObject;
        }

        /// <summary>
        /// Always adds both a Holiday and an Alternate calendar, whichever one was missing. Both
        /// share the output and input items of the first Calendar scheduler info; with no such
        /// info, both stay linked to null.
        /// </summary>
        private void _addCalendarsToProfile(IBACnetProfile profile)
        {
            IFXBACnetObject calendar = null;
            IFXBACnetObject calendar2 = null;
            IFXBACnetItemProperty calendarOutputProperty = null;
            IFXBACnetItemProperty calendarInputProperty = null;
            IFXBACnetItem output = null;
            IFXBACnetItem input = null;

            foreach (IFXObjectInfo objectInfo in _bacItemsSup.FxObjectsInfo)
            {
                var schedulerInfo = objectInfo as IFXSchedulerObjectInfo;
                if (schedulerInfo != null)
                {
                    if (schedulerInfo.Type == eBACnetSchedulerType.Calendar)
                    {
                        // These indexers throw when either referenced key is not among the
                        // supplier's items.
                        output = ((IBACnetItemsSupplier)_bacItemsSup).FXBACnetItems[objectInfo.RefOutputKey];
                        input = ((IBACnetItemsSupplier)_bacItemsSup).FXBACnetItems[objectInfo.RefInputKey];
                        break;
                    }
                }
            }

            // --> Prepare the calendar
            calendar = (IFXBACnetObject)_getObject(eBACnetObjectTypes.Calendar);

            // Link the present value property
            calendarOutputProperty = calendar.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as IFXBACnetItemProperty;
            calendarOutputProperty.Item = output;

            // Link the date List property
            calendarInputProperty = calendar.GetPropertyById(eBACnetPropertyIdentifier.DateList) as IFXBACnetItemProperty;
            calendarInputProperty.Item = input;

            // Set the calendar type
            calendar.GetPropertyById(eBACnetPropertyIdentifier.CalendarType).Value.Value = Convert.ToInt32(eBACnetCalendarType.Holiday).ToString();

            profile.AddObject(calendar);
            profile.UpdateMappedObject(calendar);

            // --> prepare the alternative calendar
            calendar2 = (IFXBACnetObject)_getObject(eBACnetObjectTypes.Calendar);
            
            // Link the present value property
            calendarOutputProperty = calendar2.GetPropertyById(eBACnetPropertyIdentifier.PresentValue) as IFXBACnetItemProperty;
            calendarOutputProperty.Item = output;

            // Link the date List property
            calendarInputProperty = calendar2.GetPropertyById(eBACnetPropertyIdentifier.DateList) as IFXBACnetItemProperty;
            calendarInputProperty.Item = input;

            // Set the calendar type
            calendar2.GetPropertyById(eBACnetPropertyIdentifier.CalendarType).Value.Value = Convert.ToInt32(eBACnetCalendarType.Alternate).ToString();

            profile.AddObject(calendar2);
            profile.UpdateMappedObject(calendar2);
        }

        private void _buildBACnetItemsSupplier(IApplication application)
        {
            // Replaces the shared supplier that every later link step uses.
            _bacItemsSup = new BACnetItemsSupplier(application);
        }

        #region IProtocolSynchronizer<IApplication> Implementation

        public void Synchronize(ISynchronizableProtocolProfile<IApplication> protocol, IApplication application)
        {
            ((IBACnetProfileManager)this).BuildItemsSupplier(application);
            _synchronize((protocol as IBACnetProfile), application);
        }

        #endregion

        #region IBACnetProfileManager Implementation

        MeasureSystem IBACnetProfileManager.MeasureSystem
        {
            get { return _measureSystem; }
            set { _measureSystem = value; }
        }

        IBACnetProfile IBACnetProfileManager.Create(eMeasureSystem ms)
        {
            // Returns a new, empty profile for the given measure system; no device object is added
            // here.
            return new BACnetProfile(ms);
        }

        [Obsolete("Use IProtocolSynchronizer<IApplication> Member: Synchronize(ISynchronizableProtocolProfile<IApplication> protocol, IApplication application)")]
        void IBACnetProfileManager.Synchronize(IBACnetProfile profile, IApplication application)
        {
            // Uses the supplier built earlier; with none built, every link fails and most objects
            // are removed.
            _synchronize(profile, application);
        }

        IFXBACnetObject IBACnetProfileManager.CreateObject(eBACnetObjectTypes type)
        {
            // Returns null for object types that have no registered class.
            return (IFXBACnetObject)_getObject(type);
        }

        List<IBACnetObjTemplate> IBACnetProfileManager.GetObjsTemplate
        {
            // Returns the internal list itself, so changes a caller makes are seen by every later
            // caller.
            get { return _templateList; }
        }

        IBACnetItemsSupplier IBACnetProfileManager.BuildItemsSupplier(IApplication application)
        {
            _buildBACnetItemsSupplier(application);
            // The returned supplier is the same instance stored in the field.
            return _bacItemsSup;
        }

        /// <summary>
        /// The supplier of a profile without its application: the network items only, so objects
        /// that need object info or events are dropped when the profile is updated. bacnetInfo and
        /// typeBuilder are not read (no file shows what BACnetInfo holds).
        /// </summary>
        IBACnetItemsSupplier IBACnetProfileManager.BuildItemsSupplier(INetworkProfile netProfile, XmlElement bacnetInfo, object typeBuilder)
        {
            // Replaces the shared supplier, so a later Load or Update links against network items
            // only.
            _bacItemsSup = new BACnetItemsSupplier(netProfile);
            return _bacItemsSup;
        }

        /// <summary>
        /// Reads a BACnetProfile element as ApdBACnetProfileSerializer writes it and links it to the
        /// items supplier built before, as the .apd loader synchronizes the profile it reads (the
        /// serializer writes an object reference only once it is linked). The device object is not
        /// saved, so it is created first, where synchronizing expects it; Update names it.
        /// </summary>
        IBACnetProfile IBACnetProfileManager.Load(XmlElement el)
        {
            // The UoM attribute is parsed by member name with Enum.Parse, which is case-sensitive
            // and throws for unknown text; a numeric string is also accepted.
            IBACnetProfile profile = new BACnetProfile((eMeasureSystem)Enum.Parse(typeof(eMeasureSystem), el.GetAttribute("UoM")));
            // The device is added before any saved object so it sits at index 0, where
            // _synchronize expects it.
            profile.AddObject((IFXBACnetObject)_getObject(eBACnetObjectTypes.Device));

            foreach (XmlElement objEl in el.SelectNodes("Objs/Obj"))
            {
                // The Id attribute gives the object type number; AddObject returns the object
                // whose properties are then filled.
                IFXBACnetObject obj = profile.AddObject((IFXBACnetObject)_getObject((eBACnetObjectTypes)Convert.ToInt32(objEl.GetAttribute("Id"))));
                foreach (XmlElement propEl in objEl.SelectNodes("Props/Prop"))
                {
                    FXBACnetProperty property = obj.GetPropertyById((eBACnetPropertyIdentifier)Convert.ToInt32(propEl.GetAttribute("Id")));
                    if (property is IFXBACnetItemProperty)
                    {
                        // An explicit link stores only the item key from FXItmKey; _synchronize
                        // resolves it later. Commandable is read only when the attribute is
                        // present.
                        if (((IFXBACnetItemProperty)property).IsExplicitLink)
                        {
                            property.Value.Value = propEl.GetAttribute("FXItmKey");
                            if (property is IFXSwBACnetItemProperty && propEl.HasAttribute("Commandable"))
                                ((IFXSwBACnetItemProperty)property).Commandable = Convert.ToBoolean(propEl.GetAttribute("Commandable"));
                        }
                        else
                            property.Value.Value = propEl.GetAttribute("Value");
                    }
                    else if (property is IFXBACnetStatesProperty)
                    {
                        // StateText keeps its FXId as value. States are replaced wholesale, and
                        // Convert.ToByte rejects state values outside 0 to 255 with an
                        // OverflowException.
                        if (property.BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.StateText)
                            property.Value.Value = propEl.GetAttribute("FXId");
                        ((IFXBACnetStatesProperty)property).States.Clear();
                        foreach (XmlElement stateEl in propEl.SelectNodes("States/State"))
                            ((IFXBACnetStatesProperty)property).States.Add(TypeBuilder.GetInstance().BuildState(stateEl.GetAttribute("Name"), Convert.ToByte(stateEl.GetAttribute("Value"))));
                    }
                    else if (property is IFXBACnetDeviceProperty)
                    {
                        property.Value.Value = propEl.GetAttribute("Value");
                        ((IFXBACnetDeviceProperty)property).ApplicationOverride = Convert.ToBoolean(propEl.GetAttribute("AppOverride"));
                    }
                    else if (property is IFXBACnetObjectProperty)
                    {
                        // An object reference stores the identifier and related type only; the
                        // actual object is linked during synchronizing.
                        property.Value.Value = propEl.GetAttribute("ObjId");
                        ((IFXBACnetObjectProperty)property).RelatedObjType = (eBACnetObjectTypes)Convert.ToInt32(propEl.GetAttribute("ObjType"));
                    }
                    else
                        property.Value.Value = propEl.GetAttribute("Value");
                }
            }

            IFXBACnetObject device = profile.FXBACnetObjs[0];
            // Passing the device's current name and model name keeps them unchanged while the
            // current supplier links the loaded objects.
            _synchronize(profile, device.Name, device.GetPropertyById(eBACnetPropertyIdentifier.ModelName).Value.Value);
            return profile;
        }

        void IBACnetProfileManager.Update(IBACnetProfile profile, string appName, string deviceName)
        {
            // Re-runs the whole synchronization against the current supplier, then renames the
            // device and sets its model name.
            _synchronize(profile, appName, deviceName);
        }

        #endregion
    }
}
