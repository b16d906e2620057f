/*
 * Builds lists of application items that are still free to be mapped to a BACnet object of a given
 * type. GetMappableItems reads the items or events of the supplier given to the constructor and
 * keeps those whose kind fits the requested type and that are not yet linked. It also counts every
 * compatible item, linked or not, so that when nothing is free it can leave an explanation in
 * WarningMessage. GetUIMappableItems calls it and turns the result into a flat list of grid rows,
 * grouping items under header rows by parent device name or by direction. The warning text is
 * written only when a list comes back empty and is never cleared, so it keeps the text from the
 * last empty result.
 */
using JALBERIO.BACnet.Core;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.UI;
using JALBERIO.UI.UserControls.TableDataGridView;


namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// Contains BACnet objects for current programmable
    /// </summary>
    public class BACnetMappableItems
    {
        #region Fields
        /// <summary>
        /// BACnet Items supplier
        /// </summary>
        private IBACnetItemsSupplier _itmSupplier = null;
        /// <summary>
        /// Msg result that can be used for showing the error message
        /// </summary>
        private string _msg = String.Empty;
        #endregion

        /// <summary>
        /// Class constructor 
        /// </summary>
        /// <param name="itmSupplier">BACnet supplier that permit to retrieve current programmable items</param>
        internal BACnetMappableItems(IBACnetItemsSupplier itmSupplier)
        {
            // The supplier is stored as given and its dictionaries are read again on each
            // GetMappableItems call, so each list reflects them at the time of that call.
            _itmSupplier = itmSupplier;
        }//BACnetMappableItems

        #region Methods
        /// <summary>
        /// Return a list of internal items that can be mapped to input
        /// object defined from input type
        /// </summary>
        /// <param name="type">eBACnetObjectType to be filter</param>
        /// <returns>List of internal items that can be mapped to defined input</returns>
        internal List<IFXBACnetItem> GetMappableItems(eBACnetObjectTypes type)
        {
            // lstIdxItems gets only compatible unlinked items, while numTot counts every
            // compatible item and is used only to word the warning text.
            List<IFXBACnetItem> lstIdxItems = new List<IFXBACnetItem>();
            int numTot = 0;
            // AI, AO, BI and BO match on the kind of ObjectInfo of extended items, AV, BV and MSV
            // match on the data type of network items, and events come from a separate collection.
            switch (type)
            {
                case eBACnetObjectTypes.AI:
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetItems.Values)
                    {
                        // Items that are not IFXBACnetItemExt are skipped here, unlike in the
                        // value cases below, which cast every item.
                        if (nmvItem is IFXBACnetItemExt && ((IFXBACnetItemExt)nmvItem).ObjectInfo is IFXAIObjectInfo)
                        {
                            numTot++;
                            if (!nmvItem.IsLinked)
                                lstIdxItems.Add(nmvItem);
                        }
                    }
                    break;
                case eBACnetObjectTypes.AO:
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetItems.Values)
                    {
                        if (nmvItem is IFXBACnetItemExt && ((IFXBACnetItemExt)nmvItem).ObjectInfo is IFXAOObjectInfo)
                        {
                            numTot++;
                            if (!nmvItem.IsLinked)
                                lstIdxItems.Add(nmvItem);
                        }
                    }
                    break;
                case eBACnetObjectTypes.BI:
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetItems.Values)
                    {
                        if (nmvItem is IFXBACnetItemExt && ((IFXBACnetItemExt)nmvItem).ObjectInfo is IFXBIObjectInfo)
                        {
                            numTot++;
                            if (!nmvItem.IsLinked)
                                lstIdxItems.Add(nmvItem);
                        }
                    }
                    break;
                case eBACnetObjectTypes.BO:
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetItems.Values)
                    {
                        if (nmvItem is IFXBACnetItemExt && ((IFXBACnetItemExt)nmvItem).ObjectInfo is IFXBOObjectInfo)
                        {
                            numTot++;
                            if (!nmvItem.IsLinked)
                                lstIdxItems.Add(nmvItem);
                        }
                    }
                    break;
                case eBACnetObjectTypes.AV:
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetItems.Values)
                    {
                        // Every entry of FXBACnetItems must be an IFXBACnetNetworkItem for this
                        // case, since the cast is unchecked and throws InvalidCastException
                        // otherwise.
                        IFXBACnetNetworkItem netItem = (IFXBACnetNetworkItem)nmvItem;
                        // Any numeric-typed item qualifies for an analog value, whatever its
                        // direction or permanence.
                        if (netItem.Type is NumericType)
                        {
                            numTot++;
                            if (!nmvItem.IsLinked)
                                lstIdxItems.Add(nmvItem);
                        }
                    }
                    break;
                case eBACnetObjectTypes.BV:
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetItems.Values)
                    {
                        IFXBACnetNetworkItem netItem = (IFXBACnetNetworkItem)nmvItem;
                        // A binary value needs a permanent item whose enumeration has exactly two
                        // states, so a three-state enumeration or a volatile item is left out.
                        if (netItem.Permanent && netItem.Type is EnumType && ((EnumType)netItem.Type).States.Count == 2)
                        {
                            numTot++;
                            if (!nmvItem.IsLinked)
                                lstIdxItems.Add(nmvItem);
                        }
                    }
                    break;
                case eBACnetObjectTypes.MSV:
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetItems.Values)
                    {
                        IFXBACnetNetworkItem netItem = (IFXBACnetNetworkItem)nmvItem;
                        // Any enumeration qualifies, whatever its state count or permanence, so a
                        // permanent two-state item is offered for both BV and MSV.
                        if (netItem.Type is EnumType)
                        {
                            numTot++;
                            if (!nmvItem.IsLinked)
                                lstIdxItems.Add(nmvItem);
                        }
                    }
                    break;
                case eBACnetObjectTypes.EventEnrollment:
                    // Events come from FXBACnetEvents, every event counts as compatible, and only
                    // its linked state filters it.
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetEvents.Values)
                    {
                        IFXBACnetEvent evtItem = (IFXBACnetEvent)nmvItem;
                        numTot++;
                        if (!((IFXBACnetItem)evtItem).IsLinked)
                            lstIdxItems.Add((IFXBACnetItem)evtItem);
                    }
                    break;
                case eBACnetObjectTypes.Calendar:
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetItems.Values)
                    {
                        // Calendars are added whatever their link state and are never counted, so
                        // an empty calendar list always reports zero compatible items.
                        if (nmvItem is IFXBACnetItemExt && ((IFXBACnetItemExt)nmvItem).ObjectInfo is IFXSchedulerObjectInfo)
                        {
                            IFXSchedulerObjectInfo sch = (IFXSchedulerObjectInfo)((IFXBACnetItemExt)nmvItem).ObjectInfo;
                            if (sch.Type == eBACnetSchedulerType.Calendar)
                                lstIdxItems.Add(nmvItem);
                        }
                    }
                    break;
                case eBACnetObjectTypes.Schedule:
                    foreach (IFXBACnetItem nmvItem in _itmSupplier.FXBACnetItems.Values)
                    {
                        if (nmvItem is IFXBACnetItemExt && ((IFXBACnetItemExt)nmvItem).ObjectInfo is IFXSchedulerObjectInfo)
                        {
                            IFXSchedulerObjectInfo sch = (IFXSchedulerObjectInfo)((IFXBACnetItemExt)nmvItem).ObjectInfo;
                            // Any scheduler type other than Calendar is treated as a Schedule.
                            if (sch.Type != eBACnetSchedulerType.Calendar)
                            {
                                numTot++;
                                if (!nmvItem.IsLinked)
                                    lstIdxItems.Add(nmvItem);
                            }
                        }
                    }
                    break;
                default:
                    // Any other object type raises a plain Exception before the warning text is
                    // touched.
                    throw new Exception("Not managed object");
            }
            #region Error message
            // For example, three compatible AI items that are all linked give an empty list with
            // numTot 3, so the text reports 3 and asks for a link to be removed; with none at all
            // it reports 0 and asks for an item to be inserted.
            if (lstIdxItems.Count == 0)
            {
                _msg = "There are: " + numTot + " item(s) compatible with this kind of object in application.\r\n";
                if (numTot > 0)
                    _msg += "All item(s) is already linked to an object, remove a previous link or insert a compatible item in application.";
                else
                    _msg += "Insert a compatible item in application if you want map this object.";
            }
            #endregion
            // The list may be empty but is never null.
            return lstIdxItems;
        }//GetMappableItems

        /// <summary>
        /// Return a list of internal items that can be mapped to input
        /// object defined from input type
        /// </summary>
        /// <param name="type">eBACnetObjectType to be filter</param>
        /// <returns>List of internal items (represented as JALBERIOGridRow) that can be mapped to defined input</returns>
        internal List<JALBERIOGridRow> GetUIMappableItems(eBACnetObjectTypes type)
        {
            JALBERIOGridRow node2Add = null;
            List<JALBERIOGridRow> ret = new List<JALBERIOGridRow>();
            // This call also sets WarningMessage when nothing is free, and Calendar reaches the
            // default case below and throws only after it has run.
            List<IFXBACnetItem> lstIdxItems = GetMappableItems(type);

            switch (type)
            {
                case eBACnetObjectTypes.AI:
                case eBACnetObjectTypes.AO:
                case eBACnetObjectTypes.BI:
                case eBACnetObjectTypes.BO:
                case eBACnetObjectTypes.Schedule:
                    #region Default Object properties
                    // Rows are grouped under one header row per parent device name, and that
                    // header's BoundItem is the name string itself.
                    JALBERIOGridRow oProgRow = null;
                    string progName = String.Empty;
                    int currProg = 0;
                    bool bAdded = false;

                    foreach (IFXBACnetItem iObjI in lstIdxItems)
                    {
                        bAdded = false;
                        // The cast holds because GetMappableItems returns only extended items for
                        // these types.
                        progName = ((IFXBACnetItemExt)iObjI).ObjectInfo.ParentDeviceName;
                        for (int i = 0; i < ret.Count; i++)
                        {
                            // The lookup compares the text of each row's BoundItem with the device
                            // name, and since ret holds both header and item rows, the first match
                            // wins.
                            if (ret[i].BoundItem.ToString() == progName)
                            {
                                node2Add = new JALBERIOGridRow(ret[i], iObjI);
                                // The row goes at the header's index plus the parent's child
                                // count; for example, a header at index 4 with ChildrenNodes.Count
                                // 2 puts the new row at index 6.
                                ret.Insert(i + node2Add.ParentNode.ChildrenNodes.Count, node2Add);
                                bAdded = true;
                                break;
                            }
                        }
                        if (!bAdded)
                        {
                            // For the first item of a device, a new header and its child are
                            // appended to the end of the list and the header is expanded.
                            oProgRow = new JALBERIOGridRow(null, progName);
                            ret.Add(oProgRow);
                            node2Add = new JALBERIOGridRow(oProgRow, iObjI);
                            ret.Add(node2Add);
                            oProgRow.ShowChildrenNodes();
                            currProg++;
                        }
                    }
                    #endregion
                    break;
                case eBACnetObjectTypes.AV:
                case eBACnetObjectTypes.BV:
                case eBACnetObjectTypes.MSV:
                    #region Network object properties
                    // Three fixed header rows are created first in this order, and each item is
                    // then placed under one of them by direction and permanence.
                    JALBERIOGridRow nodeToAddChanV = new JALBERIOGridRow(null, "Volatile Inputs");
                    ret.Add(nodeToAddChanV);
                    JALBERIOGridRow nodeToAddChanP = new JALBERIOGridRow(null, "Permanent Inputs");
                    ret.Add(nodeToAddChanP);
                    JALBERIOGridRow nodeToAddOut = new JALBERIOGridRow(null, "Outputs");
                    ret.Add(nodeToAddOut);

                    foreach (IFXBACnetNetworkItem iObjI in lstIdxItems)
                    {
                        string NodeName = String.Empty;
                        // An item whose Direction is neither Input nor Output keeps an empty
                        // NodeName and is added only if some row's BoundItem text is empty.
                        if (iObjI.Direction == eDirection.Input)
                        {
                            if (iObjI.Permanent)
                                NodeName = "Permanent Inputs";
                            else
                                NodeName = "Volatile Inputs";
                        }
                        else if (iObjI.Direction == eDirection.Output)
                        {
                            NodeName = "Outputs";
                        }
                        for (int i = 0; i < ret.Count; i++)
                        {
                            if (ret[i].BoundItem.ToString() == NodeName)
                            {
                                node2Add = new JALBERIOGridRow(ret[i], iObjI);
                                // This uses the same index arithmetic as the device grouping
                                // above, header index plus the parent's child count.
                                ret.Insert(i + node2Add.ParentNode.ChildrenNodes.Count, node2Add);
                                break;
                            }
                        }
                    }

                    // Headers without children are removed, and the scan restarts after each
                    // removal because Remove shifts later indexes. For example, with only outputs,
                    // pass one removes Volatile, pass two removes Permanent and pass three expands
                    // Outputs, ending the loop.
                    bool bEr = false;
                    do
                    {
                        bEr = false;
                        for (int i = 0; i < ret.Count; i++)
                        {
                            string oBoundName = ret[i].BoundItem.ToString();
                            if (oBoundName == "Volatile Inputs" || oBoundName == "Permanent Inputs" || oBoundName == "Outputs")
                            {
                                // A null ChildrenNodes is taken to mean no item was placed under
                                // this header.
                                if (ret[i].ChildrenNodes == null)
                                {
                                    ret.Remove(ret[i]);
                                    bEr = true;
                                    break;
                                }
                                else
                                {
                                    // A header before a removed one is expanded again on every
                                    // restarted pass.
                                    ret[i].ShowChildrenNodes();
                                }
                            }
                        }

                    } while (bEr);
                    #endregion
                    break;
                case eBACnetObjectTypes.EventEnrollment:
                    // Events are listed flat, one top-level row each, with no header.
                    foreach (IFXBACnetItem iObjI in lstIdxItems)
                    {
                        ret.Add(new JALBERIOGridRow(null, iObjI));
                    }
                    break;
                default:
                    throw new Exception("Object not managed");

            }//switch (type)
            // Rows are returned in display order, with each header ahead of its children.
            return ret;
        }//GetUIMappableItems

        #endregion//Methods

        #region Properties
        /// <summary>
        /// Return this message for display error
        /// </summary>
        internal string WarningMessage
        {
            // This is empty until a GetMappableItems call finds nothing to map, and later
            // non-empty results leave the earlier text in place.
            get { return _msg; }
        }
        #endregion//Properties
    }


}
