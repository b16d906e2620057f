/*
 * Drives a modal BACnet configuration dialog: LaunchPlugIn wires the form and its profile and
 * properties managers to the private handlers here through delegates, loads the profile stream,
 * shows the dialog and writes the saved profile back into the ref string. While the dialog is
 * open, the handlers turn grid rows into BACnet objects and properties through base-class helpers,
 * and map network items onto objects either one property at a time through a picker form or in
 * bulk by item kind. Event enrollment and schedule mappings pull in companion objects, and the
 * removal and orphan-sweep paths take those companions out again. All handlers share the inherited
 * BACnetObjects collection and the mappable-item set, which LaunchPlugIn must build before the
 * dialog opens.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Common.Types;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.BACnet.Core;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// Inherits the object collection, the object factory and the property-change helpers from
    /// PlugInServer, and adds the WinForms side: delegate wiring, grid-row building and the mapping
    /// rules for composite objects.
    /// </summary>
    public class UIPlugInServer : PlugInServer
    {

        /// <summary>
        /// Bound to the profile manager's UpdateUIProfile in _associateDelegate; the mapping
        /// handlers call it after changing objects so the grid is rebuilt.
        /// </summary>
        private UpdateUIProfile _updateUIProfile;
       
        /// <summary>
        /// Stays null until LaunchPlugIn runs, so _associateProperty and _fastMap depend on
        /// LaunchPlugIn having created it.
        /// </summary>
        private BACnetMappableItems _bacnetMappableItems = null;

        /// <summary>
        /// BACnetProfileStream is overwritten with _saveBACnetProfile whether the dialog ends with
        /// OK or not; _applyChangesToProfile runs only on OK.
        /// </summary>
        public void LaunchPlugIn(string networkProfileStream, ref string BACnetProfileStream)
        {
            BACnetFrmMain FrmMain = new BACnetFrmMain(_appName, _devName);

            // Wiring happens before any data is loaded and before ShowDialog, because every
            // callback the form raises while open is routed through these delegates.
            _associateDelegate(FrmMain);
            // The item supplier is built from the application before the mappable items that are
            // drawn from it.
            _createBACnetItemsSupplier(networkProfileStream);
            _bacnetMappableItems = _createMappableItems();
            _loadBACnetProfile(BACnetProfileStream);
            // Units are set on the form from the current measure system before it is shown; later
            // changes go through the ChangeMeausureSystem delegate.
            FrmMain._configureUoM(_measureSystem());

            // ShowDialog blocks, and all the handlers wired above run inside this call.
            if (FrmMain.ShowDialog() == DialogResult.OK)
            {
                _applyChangesToProfile();
            }

            BACnetProfileStream = _saveBACnetProfile();
        }

        /// <summary>
        /// Covers three groups: form-level actions, profile-manager actions and properties-manager
        /// actions. ShowProperties and SelectedUIObject connect the profile manager directly to the
        /// properties manager without passing through this class. _fastMap is bound twice, as the
        /// form's FastMap and the profile manager's CalendarFastMap, and _hasFatherObject is shared
        /// by both managers.
        /// </summary>
        private void _associateDelegate(BACnetFrmMain frm)
        {
            UIBACnetProfileManager UIProfileManager = frm.UIBACnetProfileManager;
            UIBACnetPropertiesManager UIPropertiesManager = frm.UIBACnetPropertiesManager;
            
            // EnabledApplyButton and GetNumOfObjects are not declared in this class; they are
            // inherited delegate members that let the base class reach the form's apply button and
            // status bar.
            EnabledApplyButton = new EnabledApplyButton(frm.EnabledApplyButton);           
            _updateUIProfile = new UpdateUIProfile(UIProfileManager.UpdateUIProfile);
            GetNumOfObjects = new GetNumOfObjects(frm.UpdateStatusBar);
            frm.ChangeMeausureSystem = new ChangeMeausureSystem(_changeMeausureSystem);
            frm.CheckMissingLink = new CheckMissingLink(_checkMissingLink);
            frm.FastMap = new FastMap(_fastMap);
            frm.ApplyChangesToProfile = new ApplyChangesToProfile(_applyChangesToProfile);

            frm.GenerateDocumentation = new GenerateDocumentation(_generateDocumentation);

            UIProfileManager.GetUIProfile = new GetUIProfile(_getUIProfile);
            UIProfileManager.CreateUIObject = new CreateUIObject(_createUIObject);
            UIProfileManager.RemoveObject = new RemoveObject(_removeBACnetObject);
            UIProfileManager.ChangeObjectIdentifier = new ChangeObjectIdentifier(_changeObjectIdentifier);
            UIProfileManager.RenameObject = new RenameObject(_renameBACnetObject);
            UIProfileManager.ShowProperties = new ShowProperties(UIPropertiesManager.ShowProperties);
            UIProfileManager.RemoveRelatedObject = new RemoveRelatedObject(_removeRelatedObject);
            UIProfileManager.HasFatherObject = new HasFatherObject(_hasFatherObject);
            UIProfileManager.SelectedUIObject = new SelectedUIObject(UIPropertiesManager.SelectedUIObject);
            UIProfileManager.ExceedLimit = new ExceedLimit(_exceedLimit);
            UIProfileManager.CalendarFastMap = new FastMap(_fastMap);

            UIPropertiesManager.AssociateProperty = new AssociateProperty(_associateProperty);
            UIPropertiesManager.ChangePropertyValue = new ChangePropertyValue(_changePropertyValue);
            UIPropertiesManager.ChangePropertyState = new ChangePropertyState(_changePropertyState);
            UIPropertiesManager.HasFatherObject = new HasFatherObject(_hasFatherObject);
            UIPropertiesManager.IsAlternateSchedule = new IsAlternateSchedule(_IsAlternateSchedule);
        }

        /// <summary>
        /// Appends to the caller's list without clearing it and builds a two-level tree with one
        /// parent row per object template and one child row per bound object of the same type.
        /// Example: templates AI and BO plus three bound AI objects give rows AI, three AI
        /// children, then BO. The cost is templates times bound objects.
        /// </summary>
        private void _getUIProfile(List<JALBERIOGridRow> rows)
        {
            List<IBACnetObjTemplate> objTemplates = _createBACnetObjectsTemplate();

            foreach (IBACnetObjTemplate tmpl in objTemplates)
            {
                JALBERIOGridRow uiObjRow = new JALBERIOGridRow(null, tmpl);

                rows.Add(uiObjRow);

                foreach (IFXBACnetObject boundedObj in BACnetObjects)
                {
                    if (tmpl.Type == boundedObj.Type)
                    {
                        rows.Add(new JALBERIOGridRow(uiObjRow, boundedObj));
                    }
                }

                // Called only after all of the template's children have been added.
                uiObjRow.ShowChildrenNodes();
            }
        }

        /// <summary>
        /// Expects the row's parent to be a template row as built by _getUIProfile; the template's
        /// type decides which object is created, and the new object becomes the row's bound item.
        /// </summary>
        private void _createUIObject(JALBERIOGridRow row)
        {
            IFXBACnetObject fxObj = null;
            eBACnetObjectTypes tmplType = ((IBACnetObjTemplate)row.ParentNode.BoundItem).Type;

            fxObj = _createBACnetObject(tmplType);
            row.BoundItem = fxObj;            
        }

        /// <summary>
        /// Clears the object's mapping flag while the picker is open and sets it again at the end,
        /// whether or not the user confirmed. Candidate items come from the mappable-item set
        /// filtered by the parent object's type.
        /// </summary>
        private void _associateProperty(JALBERIOGridRow uiBacProp)
        {
            FXBACnetProperty bacProp = null;
            IFXBACnetObject bacObj = null;
            IFXBACnetItem item = null;
            List<JALBERIOGridRow> itemList = null;
            Form frm = null;
            
            bacProp = (FXBACnetProperty)uiBacProp.BoundItem;
            bacObj = bacProp.Parent;
            bacObj.SetMappingFlag(false);
            itemList = _bacnetMappableItems.GetUIMappableItems(bacObj.Type);

            // With no candidates, the set's warning text is shown and no picker opens.
            if (itemList.Count == 0)
            {
                MessageBox.Show(_bacnetMappableItems.WarningMessage, "Info", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            // Event enrollments get the event picker; every other type gets the point picker,
            // which also receives the measure system for unit handling.
            if (bacObj.Type == eBACnetObjectTypes.EventEnrollment)
                frm = new FXEventsFrm(uiBacProp, itemList);
            else
                frm = new FXPointFrm(uiBacProp, itemList, _measureSystem());

            if (frm.ShowDialog() == DialogResult.OK)
            {
                // The unit of measure is reset before the new item is applied, so the object does
                // not keep a unit from its previous mapping.
                if (bacObj is IUoMDependentObject)
                {
                    ((IUoMDependentObject)bacObj).ResetUnitOfMeausure();
                }

                if (bacObj.Type == eBACnetObjectTypes.EventEnrollment)
                {
                    item = (IFXBACnetEvent)((FXEventsFrm)frm).FXBACnetEvent;
                    _configureEventEnrollment(bacObj, (IFXBACnetEvent)item);
                }
                else
                {
                    item = (IFXBACnetNetworkItem)((FXPointFrm)frm).FXBACnetItem;

                    // A schedule maps to several companion objects, so it takes its own path
                    // instead of a single property write.
                    if (bacObj.Type == eBACnetObjectTypes.Schedule)
                        _configureSchedule(bacObj, item);
                    else
                    {
                        // The flag is true only for an item whose direction is Input; for example
                        // an output item gives false.
                        Boolean @value = (((IFXBACnetNetworkItem)item).Direction == eDirection.Input);
                        _changePropertyValue(bacProp, item, @value);
                    }
                }

                // Only objects that report themselves as mapped after configuration are pushed
                // through _updateMappedObject.
                if (bacObj.IsMapped)
                {
                    _updateMappedObject(bacObj);
                }

                _updateUIProfile();
            }

            bacObj.SetMappingFlag(true);
        }

        /// <summary>
        /// Builds the companions of an event enrollment: a multistate value whose PresentValue
        /// carries the event item, and a notification class whose AckRequired matches the event. An
        /// existing multistate value referenced by ObjectPropertyReference is reused; otherwise one
        /// is created if the MSV limit allows. If the limit is reached, a message is shown and
        /// nothing else is configured.
        /// </summary>
        private void _configureEventEnrollment(IFXBACnetObject eeObject, IFXBACnetEvent fxBacItem)
        {
            IFXBACnetObject msvObject = null;
            IFXBACnetObject nClassObject = null;
            FXBACnetProperty bacProp = null;
            IFXBACnetObjectProperty msvPropRef = null;
            IFXBACnetObjectProperty nClassPropRef = null;
            eBACnetAckRequired ackReq = eBACnetAckRequired.NotRequired;
            Boolean needCreateNClass = true;
            Boolean exceed = false;

            msvPropRef = (IFXBACnetObjectProperty)eeObject.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference);
            nClassPropRef = (IFXBACnetObjectProperty)eeObject.GetPropertyById(eBACnetPropertyIdentifier.NotificationClass);

            if (msvPropRef.BACnetObject != null)
                msvObject = msvPropRef.BACnetObject;
            else
            {
                exceed = _exceedLimit(eBACnetObjectTypes.MSV);

                if (!exceed)
                    msvObject = _createBACnetObject(eBACnetObjectTypes.MSV);
                else
                    UIBACnetProfileManager.ShowExceedLimitMsg("Can't map Event Enrollment because Multistate Value \r\nobjects limit has been reached.");
            }

            if (!exceed)
            {
                bacProp = msvObject.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                _changePropertyValue(bacProp, fxBacItem, false);
                // The enrollment's ObjectPropertyReference is pointed at the multistate value
                // after that value's PresentValue has been bound.
                _changePropertyValue((FXBACnetProperty)msvPropRef, msvObject);
                _updateMappedObject(msvObject);

                // Example: an event with AckRequired true selects Required; otherwise NotRequired
                // from the initial value is kept.
                if (fxBacItem.AckRequired)
                {
                    ackReq = eBACnetAckRequired.Required;
                }

                // Clearing the link first drops this enrollment's hold on its previous
                // notification class, and the search below then sets the new link before the
                // orphan sweep. The sweep can therefore remove a class no enrollment still uses,
                // while the one just chosen stays referenced.
                nClassPropRef.BACnetObject = null;

                foreach (IFXBACnetObject boundObject in BACnetObjects)
                {
                    if (boundObject.Type == eBACnetObjectTypes.NotificationClass)
                    {
                        // The stored AckRequired value is held as a string, so it is converted to
                        // an integer and compared with the enum's numeric value; the first
                        // matching class wins.
                        if (Convert.ToInt32(boundObject.GetPropertyById(eBACnetPropertyIdentifier.AckRequired).Value.Value) == (Int32)ackReq)
                        {
                            nClassPropRef.BACnetObject = boundObject;
                            needCreateNClass = false;
                            break;
                        }
                    }
                }

                _checkForOrphanNotificationClass();

                // A class created here comes after the orphan sweep, so it is not checked by it.
                if (needCreateNClass)
                {
                    nClassObject = _createBACnetObject(eBACnetObjectTypes.NotificationClass);
                    _changePropertyValue(nClassObject.GetPropertyById(eBACnetPropertyIdentifier.AckRequired), Convert.ToString((Int32)ackReq));
                    _changePropertyValue((FXBACnetProperty)nClassPropRef, nClassObject);
                    _updateMappedObject(nClassObject);
                }
            }
        }

        /// <summary>
        /// Maps a schedule item onto a Schedule object and its companions: an output object (BV or
        /// MSV) listed in ListOfObjectPropertyReferences, an optional alternate schedule, and, when
        /// exception days are connected, holiday and alternate calendars. An alternate schedule is
        /// needed only when the item's info has a non-empty RefAlternateEventKey and
        /// IsRefExceptionDayConnected. An existing one is reused when needed and removed when not;
        /// a missing one is created if the Schedule limit allows. When the limit is reached, a
        /// message is shown and nothing else is configured.
        /// </summary>
        private void _configureSchedule(IFXBACnetObject fxBacObj, IFXBACnetItem fxBacItem)
        {
            IFXBACnetObject asObject = null;
            IFXBACnetObject emObject = null;
            IFXBACnetObject fxEMObject = null;
            IFXBACnetObject fxASObject = null;
            FXBACnetProperty asProp = null;
            FXBACnetProperty fxEMProp = null;
            Boolean createAS = false;
            Boolean exceed = false;
            IFXBACnetItemProperty fxBacItmProp = (IFXBACnetItemProperty)fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
            IFXBACnetItemExt fxBacItemExt = (IFXBACnetItemExt)fxBacItem;
            IFXSchedulerObjectInfo objInfo = (IFXSchedulerObjectInfo)fxBacItemExt.ObjectInfo;

            // The lookup uses the item currently bound to PresentValue, i.e. the previous mapping,
            // so the old alternate schedule is found before the new item replaces it.
            asObject = _retriveAlternateSchedule((IFXBACnetItemExt)fxBacItmProp.Item);            

            if (asObject != null)
            {
                // The condition is evaluated on the new item, so reuse happens only when both the
                // old and the new mapping call for an alternate schedule.
                if (!string.IsNullOrEmpty(objInfo.RefAlternateEventKey) && objInfo.IsRefExceptionDayConnected)
                    createAS = true;
                else
                    _removeBACnetObject(asObject);
            }
            else
            {
                if (!string.IsNullOrEmpty(objInfo.RefAlternateEventKey) && objInfo.IsRefExceptionDayConnected)
                {
                    exceed = _exceedLimit(eBACnetObjectTypes.Schedule);

                    if (!exceed)
                    {
                        asObject = _createBACnetObject(eBACnetObjectTypes.Schedule);
                        createAS = true;
                    }
                    else
                        UIBACnetProfileManager.ShowExceedLimitMsg("This mapping required Alternate schedule but Schedule \r\nobjects limit has been reached.");
                }
            }

            if (!exceed)
            {
                fxEMProp = fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences);
                emObject = _getScheduleRelatedObject(fxBacItem, fxEMProp);

                // Without an output object the mapping is abandoned, and an alternate schedule
                // reused or created above is removed so it is not left without an output.
                if (emObject == null)
                {
                    if (createAS)
                    {
                        _removeBACnetObject(asObject);
                    }
                }
                else
                {
                    // The primary schedule binds PresentValue to the item and WeeklySchedule to
                    // the item named by RefInputKey; the alternate schedule below binds
                    // WeeklySchedule to the RefAlternateEventKey item instead. That key difference
                    // is what _retriveAlternateSchedule and _removeRelatedObject use to tell them
                    // apart.
                    _changePropertyValue((FXBACnetProperty)fxBacItmProp, fxBacItem);
                    asProp = fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule);
                    _changePropertyValue(asProp, _getItemByKey(objInfo.RefInputKey));
                    _changePropertyValue(fxEMProp, emObject);
                    _updateMappedObject(emObject);

                    if (createAS)
                    {
                        asProp = asObject.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                        _changePropertyValue(asProp, fxBacItem);
                        asProp = asObject.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule);
                        _changePropertyValue(asProp, _getItemByKey(objInfo.RefAlternateEventKey));
                        fxEMProp = asObject.GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences);
                        // Both schedules reference the same output object.
                        _changePropertyValue(fxEMProp, emObject);
                        _updateMappedObject(asObject);                        
                    }

                    if (objInfo.IsRefExceptionDayConnected)
                    {
                        // Creates the calendar pair if the calendar item is not yet mapped, and
                        // refreshes the grid.
                        _fastMap(eBACnetItemType.Calendar);
             
                        // The loop has no break, so when several calendars of the same kind exist,
                        // the last one in collection order is used.
                        foreach (IFXBACnetObject item in BACnetObjects)
                        {
                            if (item.Type == eBACnetObjectTypes.Calendar)
                            {
                                if (item.GetPropertyById(eBACnetPropertyIdentifier.CalendarType).Value.Value == ((Int32)eBACnetCalendarType.Holiday).ToString())
                                    fxASObject = item;
                                else if (item.GetPropertyById(eBACnetPropertyIdentifier.CalendarType).Value.Value == ((Int32)eBACnetCalendarType.Alternate).ToString())
                                    fxEMObject = item;
                            }
                        }
                      
                        // The link is written twice: as the calendar's identifier text in the
                        // property value and as the object reference on the property.
                        fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.HolidayCalendar).Value.Value = fxASObject.Identifier.ToString();
                        ((IFXBACnetObjectProperty)fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.HolidayCalendar)).BACnetObject = fxASObject;

                        if (asObject != null)
                        {
                            asObject.GetPropertyById(eBACnetPropertyIdentifier.AlternateCalendar).Value.Value = fxEMObject.Identifier.ToString();
                            ((IFXBACnetObjectProperty)asObject.GetPropertyById(eBACnetPropertyIdentifier.AlternateCalendar)).BACnetObject = fxEMObject;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the first mapped Schedule whose WeeklySchedule item key equals the given item's
        /// RefAlternateEventKey. Returns null when the item is null, the key is empty, exception
        /// days are not connected, or no schedule matches.
        /// </summary>
        private IFXBACnetObject _retriveAlternateSchedule(IFXBACnetItemExt fxBacItmExt)
        {
            IFXBACnetObject asObject = null;
            IFXSchedulerObjectInfo objInfo;

            if (fxBacItmExt != null)
            {
                objInfo = (IFXSchedulerObjectInfo)fxBacItmExt.ObjectInfo;

                if (!string.IsNullOrEmpty(objInfo.RefAlternateEventKey) && objInfo.IsRefExceptionDayConnected)
                {
                    foreach (IFXBACnetObject boundObj in BACnetObjects)
                    {
                        if (boundObj.Type == eBACnetObjectTypes.Schedule && boundObj.IsMapped)
                        {
                            IFXBACnetItemProperty fxBacItmProp = (IFXBACnetItemProperty)boundObj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule);
                            IFXBACnetItem fxBacItem = fxBacItmProp.Item;

                            if (fxBacItem.Key == objInfo.RefAlternateEventKey)
                            {
                                asObject = boundObj;
                                break;
                            }
                        }
                    }
                }
            }

            return asObject;
        }

        /// <summary>
        /// The scheduler type chooses the output type: OnOff needs a BV, every other type an MSV.
        /// An object already linked through listOfObjPropRefs is reused when its type matches; if
        /// the type differs it is removed and replaced, and if none is linked a new one is created.
        /// Example: a link to an MSV with an OnOff item removes the MSV and creates a BV. The limit
        /// is checked once, before any change. The returned object has its PresentValue bound to
        /// the item, or is null after the limit message.
        /// </summary>
        private IFXBACnetObject _getScheduleRelatedObject(IFXBACnetItem fxBacItem, FXBACnetProperty listOfObjPropRefs)
        {
            FXBACnetProperty bacProp = null;
            IFXBACnetObject emObject = null;
            eBACnetObjectTypes type;
            Boolean exceed = false;

            type = ((IFXSchedulerObjectInfo)((IFXBACnetItemExt)fxBacItem).ObjectInfo).Type == eBACnetSchedulerType.OnOff ?  
                eBACnetObjectTypes.BV : eBACnetObjectTypes.MSV;

            emObject = ((IFXBACnetObjectProperty)listOfObjPropRefs).BACnetObject;
            exceed = _exceedLimit(type);
            
            if (emObject == null && !exceed)
                emObject = _createBACnetObject(type);
            else if (!exceed && emObject.Type != type)
            {
                _removeBACnetObject(emObject);

                if (!exceed)
                {
                    emObject = _createBACnetObject(type);
                }
            }            

            if (emObject == null && exceed)
                UIBACnetProfileManager.ShowExceedLimitMsg("This mapping required " + type.ToString() + " but " + type.ToString() +
                    "\r\nobjects limit has been reached.");
            else
            {
                bacProp = emObject.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                _changePropertyValue(bacProp, fxBacItem);
            }

            return emObject;
        }

        /// <summary>
        /// Removes every notification class that no event enrollment references through its
        /// NotificationClass property. After each removal the scan restarts from the beginning
        /// instead of continuing an enumeration the removal may have changed, and it ends when a
        /// full pass removes nothing. Example: three classes with two unreferenced take three
        /// passes.
        /// </summary>
        private void _checkForOrphanNotificationClass()
        {
            IFXBACnetObject tmpObj = null;
            Boolean orphanNC = true;
            Boolean exitForEach = true;

            do
            {
                exitForEach = true;

                foreach (IFXBACnetObject boundObj in BACnetObjects)
                {
                    if (boundObj.Type == eBACnetObjectTypes.NotificationClass)
                    {
                        tmpObj = boundObj;
                        orphanNC = true;

                        foreach (IFXBACnetObject boundObj2 in BACnetObjects)
                        {
                            if (boundObj2.Type == eBACnetObjectTypes.EventEnrollment && ((IFXBACnetObjectProperty)boundObj2.GetPropertyById(eBACnetPropertyIdentifier.NotificationClass)).BACnetObject == tmpObj)
                            {
                                orphanNC = false;
                                break;
                            }
                        }

                        if (orphanNC)
                        {
                            _removeBACnetObject(tmpObj);
                            exitForEach = false;
                            break;
                        }

                    }
                }
            } while (!exitForEach);
        }

        /// <summary>
        /// Removes the companions of an object being deleted. For an event enrollment, that is its
        /// multistate value, followed by the orphan notification-class sweep. For a mapped
        /// schedule, it is the linked output object plus the alternate schedule whose
        /// WeeklySchedule key matches the RefAlternateEventKey of the schedule's item. Other types
        /// have no companions here.
        /// </summary>
        private void _removeRelatedObject(IFXBACnetObject fxBacObj)
        {
            IFXBACnetObject tmpObj = null;
            IFXBACnetItemExt schedule = null;
            IFXBACnetItemProperty schedProp = null;
            IFXBACnetItemProperty fxAsProp = null;            

            if (fxBacObj.Type == eBACnetObjectTypes.EventEnrollment)
            {
                tmpObj = ((IFXBACnetObjectProperty)fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference)).BACnetObject;
                
                if (tmpObj != null)
                {
                    _removeBACnetObject(tmpObj);
                }

                _checkForOrphanNotificationClass();
            }
            else if (fxBacObj.Type == eBACnetObjectTypes.Schedule)
            {

                if (fxBacObj.IsMapped)
                {
                    tmpObj = ((IFXBACnetObjectProperty)fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences)).BACnetObject;
                    _removeBACnetObject(tmpObj);
                    schedProp = (IFXBACnetItemProperty)fxBacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                    schedule = (IFXBACnetItemExt)schedProp.Item;

                    foreach (IFXBACnetObject boundObj in BACnetObjects)
                    {
                        if (boundObj.Type == eBACnetObjectTypes.Schedule && boundObj.IsMapped)
                        {
                            fxAsProp = (IFXBACnetItemProperty)boundObj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule);

                            if (((IFXSchedulerObjectInfo)schedule.ObjectInfo).RefAlternateEventKey == fxAsProp.Item.Key)
                            {
                                _removeBACnetObject(boundObj);
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Bulk-maps every mappable item of one kind and refreshes the grid at the end. For each
        /// item, the kind's limit is checked first, and items that _isMapableObject reports as
        /// already mapped are skipped. Reaching a limit shows a message and stops only the current
        /// item loop. Software does nothing, and any value not handled throws.
        /// </summary>
        private void _fastMap(eBACnetItemType itemType)
        {
            List<IFXBACnetItem> itemList = null;
            IFXBACnetObject bacObj = null;
            Boolean exceed = false;

            switch (itemType)
            {
                case eBACnetItemType.Hardware:

                    // The four hardware types are handled in turn, so hitting the AI limit still
                    // lets AO, BI and BO be mapped.
                    foreach (eBACnetObjectTypes type in new eBACnetObjectTypes[] { eBACnetObjectTypes.AI, eBACnetObjectTypes.AO, eBACnetObjectTypes.BI, eBACnetObjectTypes.BO })
                    {
                        itemList = _bacnetMappableItems.GetMappableItems(type);

                        foreach (IFXBACnetItemExt fxBacItem in itemList)
                        {
                            exceed = _exceedLimit(type);

                            if (_isMapableObject(type, fxBacItem) && !exceed)
                            {
                                bacObj = _createBACnetObject(type);
                                FXBACnetProperty fxBacProp = bacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                                _changePropertyValue(fxBacProp, fxBacItem);
                                _updateMappedObject(bacObj);
                            }
                            else
                            {
                                if (exceed)
                                {
                                    UIBACnetProfileManager.ShowExceedLimitMsg("Cant't map " + type.ToString() + "\r\nobjects limit has been reached.");
                                    break;
                                }
                            }
                        }
                    }

                    break;
                case eBACnetItemType.Events:
                    itemList = _bacnetMappableItems.GetMappableItems(eBACnetObjectTypes.EventEnrollment);

                    foreach (IFXBACnetEvent fxBacItem in itemList)
                    {
                        // Each enrollment also creates a multistate value, so both limits are
                        // checked.
                        exceed = _exceedLimit(eBACnetObjectTypes.EventEnrollment) || _exceedLimit(eBACnetObjectTypes.MSV);

                        // The event is resolved to its network item by key before the
                        // already-mapped check, because the enrollment's link to the item goes
                        // through its multistate value.
                        if (_isMapableObject(eBACnetObjectTypes.EventEnrollment, _getItemByKey(((IFXBACnetItem)fxBacItem).Key)) && !exceed)
                        {
                            bacObj = _createBACnetObject(eBACnetObjectTypes.EventEnrollment);
                            _configureEventEnrollment(bacObj, fxBacItem);
                            _updateMappedObject(bacObj);
                        }
                        else
                        {
                            if (exceed)
                            {
                                UIBACnetProfileManager.ShowExceedLimitMsg("Cant't map Event Enrollment, objects limit has been reached.\r\nCheck Event Enrollment or MSV limit.");
                                break;
                            }
                        }
                    }

                    break;
                case eBACnetItemType.Calendar:
                    itemList = _bacnetMappableItems.GetMappableItems(eBACnetObjectTypes.Calendar);

                    if (itemList.Count == 0)
                    {
                        break;
                    }

                    // Only the first calendar item is used, and no limit is checked for it.
                    IFXBACnetItemExt fxBacItem2 = (IFXBACnetItemExt)itemList[0];

                    if (fxBacItem2 != null && _isMapableObject(eBACnetObjectTypes.Calendar, fxBacItem2))
                    {
                        // Both calendars below are bound to the same item, named by RefOutputKey,
                        // and differ only in CalendarType: one Alternate, one Holiday.
                        // _configureSchedule then picks them apart by that type.
                        String key = fxBacItem2.ObjectInfo.RefOutputKey;
                        FXBACnetProperty bacProp = null;
                        FXBACnetProperty calType = null;
                        String value = String.Empty;

                        bacObj = _createBACnetObject(eBACnetObjectTypes.Calendar);
                        calType = bacObj.GetPropertyById(eBACnetPropertyIdentifier.CalendarType);
                        value = Convert.ToInt32(eBACnetCalendarType.Alternate).ToString();
                        _changePropertyValue(calType, value);
                        bacProp = bacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                        _changePropertyValue(bacProp, _getItemByKey(key));
                        _updateMappedObject(bacObj);

                        bacObj = _createBACnetObject(eBACnetObjectTypes.Calendar);
                        calType = bacObj.GetPropertyById(eBACnetPropertyIdentifier.CalendarType);
                        value = Convert.ToInt32(eBACnetCalendarType.Holiday).ToString();
                        _changePropertyValue(calType, value);
                        bacProp = bacObj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                        _changePropertyValue(bacProp, _getItemByKey(key));
                        _updateMappedObject(bacObj);
                    }

                    break;
                case eBACnetItemType.Schedule:
                    itemList = _bacnetMappableItems.GetMappableItems(eBACnetObjectTypes.Schedule);

                    foreach (IFXBACnetItem fxBacItem in itemList)
                    {
                        exceed = _exceedLimit(eBACnetObjectTypes.Schedule);

                        if (_isMapableObject(eBACnetObjectTypes.Schedule, fxBacItem) && !exceed)
                        {
                            bacObj = _createBACnetObject(eBACnetObjectTypes.Schedule);
                            _configureSchedule(bacObj, fxBacItem);

                            // A schedule that _configureSchedule left unmapped, for example
                            // because a companion limit was reached, is removed and then treated
                            // as a limit stop.
                            if (!bacObj.IsMapped)
                            {
                                _removeBACnetObject(bacObj);
                                exceed = true;
                            }
                            else
                            {
                                _updateMappedObject(bacObj);
                            }
                        }
                        else
                        {
                            if (exceed)
                            {
                                UIBACnetProfileManager.ShowExceedLimitMsg("Cant't map Schedule, objects limit has been reached.\r\nCheck Schedule, BV or MSV limit.");
                                break;
                            }
                        }
                    }

                    break;
                case eBACnetItemType.Software:
                    break;
                default:
                    throw new Exception("Type not managed");
            }

            _updateUIProfile();
        }

        /// <summary>
        /// Returns false if any bound object of the given type already holds a mandatory link to an
        /// item with the same key. The link can be direct, through an item property, or indirect,
        /// through an object property whose linked object's PresentValue item has that key.
        /// Example: an enrollment whose ObjectPropertyReference points to an MSV bound to key K
        /// blocks mapping K again. Otherwise returns true.
        /// </summary>
        private Boolean _isMapableObject(eBACnetObjectTypes type, IFXBACnetItem fxBacItem)
        {
            IFXBACnetItemProperty fxBacItmProp = null;
            IFXBACnetObjectProperty fxBacObjProp = null;

            foreach (IFXBACnetObject boundObj in BACnetObjects)
            {
                if (boundObj.Type == type)
                {
                    foreach (FXBACnetProperty prop in boundObj.DesignProperties)
                    {
                        if (prop is IFXBACnetAssociableProperty && ((IFXBACnetAssociableProperty)prop).IsMandatoryLink)
                        {
                            if (prop is IFXBACnetItemProperty)
                            {
                                fxBacItmProp = (IFXBACnetItemProperty)prop;

                                if (fxBacItmProp.Item != null && fxBacItmProp.Item.Key == fxBacItem.Key)
                                {
                                    return false;
                                }
                            }
                            else if (prop is IFXBACnetObjectProperty)
                            {
                                fxBacObjProp = (IFXBACnetObjectProperty)prop;
                                if (fxBacObjProp.BACnetObject != null)
                                {
                                    if (((IFXBACnetItemProperty)fxBacObjProp.BACnetObject.GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item.Key == fxBacItem.Key)
                                    {
                                        return false;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Returns true when the check is disabled in the BACnet configuration or no missing links
        /// are found. Otherwise it lists them in a modal window and returns false.
        /// </summary>
        private Boolean _checkMissingLink()
        {
            Boolean missingLinks = true;
            List<MissingLink> missingLinkList = null;
            List<JALBERIOGridRow> rows = new List<JALBERIOGridRow>();

            if (!JALBERIO.FX.Profiles.BACnet.Configuration.BACnetConfiguration.GetInstance().CheckMissingLink) 
            {
                return missingLinks;
            }

            missingLinkList = _getMissingLinks();

            if (missingLinkList.Count > 0)
            {
                missingLinks = false;

                foreach (MissingLink ml in missingLinkList)
                {
                    JALBERIOGridRow ruiMissingLink = new JALBERIOGridRow(null, ml);
                    rows.Add(ruiMissingLink);
                    // Each missing link row gets one empty child row beneath it before its
                    // children are shown.
                    JALBERIOGridRow ruiDummy = new JALBERIOGridRow(ruiMissingLink, null);
                    rows.Add(ruiDummy);
                    ruiMissingLink.ShowChildrenNodes();
                }

                new CheckMissingLinkFrm(rows).ShowDialog();
            }

            return missingLinks;
        }

        /// <summary>
        /// Adapter for the properties manager: unwraps the row's bound property and passes it, with
        /// the writable flag, to the base overload.
        /// </summary>
        private void _changePropertyValue(JALBERIOGridRow uiProp, object value, bool writable)
        {
            FXBACnetProperty fxBacProp = (FXBACnetProperty)uiProp.BoundItem;
            base._changePropertyValue(fxBacProp, value, writable);
        }

        /// <summary>
        /// Same unwrapping as above, forwarding the value and state to the base state-change
        /// helper.
        /// </summary>
        private void _changePropertyState(JALBERIOGridRow uiProp, object value, JALBERIO.Common.Types.IState state)
        {
            FXBACnetProperty fxBacProp = (FXBACnetProperty)uiProp.BoundItem;
            base._changePropertyState(fxBacProp, value, state);
        }
    }
}
