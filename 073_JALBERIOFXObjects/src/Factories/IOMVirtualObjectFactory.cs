/*
 * Replaces the hardware object of an IOM type with a virtual object, then trims that object's
 * profile using per-item IOM settings. CreateAppObject lets the base factory build the hardware
 * object and copies its identity fields into a new IOMVirtualObject. CreateProfile runs the base
 * profile load, opens the object's config file through DBConnections and reads its
 * AppObject/IOMConfig section. Attributes, inputs and outputs then each pass through a load method
 * that looks up every item by name via pGetIOMItemInfo, sets its visibility and removes the items
 * marked to skip. Only items the base load already put in the lists are examined, so items can be
 * hidden or removed but never added.
 */
using System.Collections.Generic;
using System.Xml.XPath;

using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Items;

namespace JALBERIO.FX.Objects.Factories
{
    /// <summary>
    /// This type overload some of the behavior of HwObjectFactory when IOM is involved, because, for example, IOM
    /// Hardware objectes will not be present on the IOM application, but their virtual representations.
    /// </summary>
    internal class IOMVirtualObjectFactory : HwObjectFactory
    {
        /// <summary>
        /// Flags read from one IOMConfig entry; pGetIOMItemInfo sets defaults first, so an item
        /// without an entry comes back visible, not skipped and not unit dependent.
        /// </summary>
        struct IOMItemInfo
        {
            public bool IsVisible;
            /// <summary>
            /// Set only when the entry's SkipByMasterIOM attribute is exactly "1"; the load methods
            /// remove such items from the profile.
            /// </summary>
            public bool IsToSkipByMaster;
            public bool IsUnitDependent;
        }

        public IOMVirtualObjectFactory(string path): base(path)
        {
        }

        protected override IAppObject CreateAppObject(AppObjectInfo objInfo)
        {
            // The cast requires the base factory to return an HWObject for this object info; that
            // object only supplies name, description, id, category and icon to the virtual object
            // returned in its place.
            var hwObject = (HWObject)base.CreateAppObject(objInfo);

            var appObj = new IOMVirtualObject(hwObject.Name, hwObject.Description, hwObject.SwID, hwObject.Category, hwObject.ObjIcon, "", "");
            return appObj;
        }

        protected override void CreateProfile(IAppObject appObj, AppObjectInfo objInfo)
        {
            // The base load must run first, because the loops below only walk items already
            // present in the profile lists.
            base.CreateProfile(appObj, objInfo);

            var dbConnections = DBConnections.GetInstance();
            var objectConfigsFile = dbConnections.GetObjectConfigFile(appObj.SwID);
            // The config file is parsed again here, separately from the base load, to reach the
            // IOM-specific section.
            var doc = new XPathDocument(objectConfigsFile);
            var objNavigator = doc.CreateNavigator();

            // If the file has no AppObject/IOMConfig node, configNav is null and every item
            // gets the default flags.
            var configNav = objNavigator.SelectSingleNode("AppObject/IOMConfig");
            var TypedObject = (IOMVirtualObject)appObj;

            pLoadAttributes(TypedObject.Profile.Attributes, objNavigator.SelectSingleNode("AppObject/Attributes"), configNav == null ? null : configNav.SelectSingleNode(XML_ELEM_OBJ_ATTS));
            pLoadInputs(TypedObject.Profile.Inputs, objNavigator.SelectSingleNode("AppObject/InReferences"), configNav == null ? null : configNav.SelectSingleNode("InReferences"));
            pLoadOutputs(TypedObject.Profile.Outputs, objNavigator.SelectSingleNode("AppObject/OutReferences"), configNav == null ? null : configNav.SelectSingleNode("OutReferences"), true);
            pLoadOutputs(TypedObject.Profile.Outputs, objNavigator.SelectSingleNode("AppObject/InternalValues"), configNav == null ? null : configNav.SelectSingleNode("OutReferences"), false);
        }

        /// <summary>
        /// Overriding without calling base means the base class's size calculation does not run for
        /// these objects.
        /// </summary>
        protected override void CalculateCDBSize(IAppObject obj)
        {
            //Not implemented
        }

        private void pLoadOutputs(ObjectItemList<IOutput> objectItems, XPathNavigator oNavigator, XPathNavigator IOMConfigNav, bool isExternal)
        {
            List<IObjectItem> toRemoveObjectItems = new List<IObjectItem>();
            const string xpathQuery = "OutReference[@Name='{0}']";
            foreach (IObjectItem objectItem in objectItems)
            {
                string itemName = objectItem.Name;
                var visData = pGetIOMItemInfo(IOMConfigNav, string.Format(xpathQuery, itemName));
                if (visData.IsToSkipByMaster) toRemoveObjectItems.Add(objectItem);
                objectItem.IsVisible = visData.IsVisible;
            }

            // Removal waits for this second loop so the list is not changed while the first loop
            // is enumerating it.
            foreach (IOutput outReference in toRemoveObjectItems)
            {
                objectItems.Remove(outReference);
            }
        }

        /// <summary>
        /// Same two-pass pattern as pLoadOutputs, matched against InReference entries.
        /// </summary>
        private void pLoadInputs(ObjectItemList<IInput> objectItems, XPathNavigator oNavigator, XPathNavigator IOMConfigNav)
        {
            List<IObjectItem> toRemoveObjectItems = new List<IObjectItem>();
            const string xpathQuery = "InReference[@Name='{0}']";
            foreach (IObjectItem objectItem in objectItems)
            {
                string itemName = objectItem.Name;
                var visData = pGetIOMItemInfo(IOMConfigNav, string.Format(xpathQuery, itemName));
                if (visData.IsToSkipByMaster) toRemoveObjectItems.Add(objectItem);
                objectItem.IsVisible = visData.IsVisible;
            }

            foreach (IInput inReference in toRemoveObjectItems)
            {
                objectItems.Remove(inReference);
            }
        }

        private void pLoadAttributes(Attributes objectItems, XPathNavigator oNavigator, XPathNavigator IOMConfigNav)
        {
            List<IObjectItem> toRemoveObjectItems = new List<IObjectItem>();
            const string xpathQuery = "Attrib[@Name='{0}']";
            foreach (IObjectItem objectItem in objectItems)
            {
                string itemName = objectItem.Name;
                var visData = pGetIOMItemInfo(IOMConfigNav, string.Format(xpathQuery, itemName));
                // Unlike inputs and outputs, a skipped attribute keeps its visibility untouched;
                // on the else branch IsToSkipByMaster is false, so the assigned value equals
                // IsVisible.
                if (visData.IsToSkipByMaster) toRemoveObjectItems.Add(objectItem);
                else objectItem.IsVisible = visData.IsVisible && !visData.IsToSkipByMaster;
            }

            foreach (IAttribute attribute in toRemoveObjectItems)
            {
                objectItems.Remove(attribute);
            }
        }

        private IOMItemInfo pGetIOMItemInfo(XPathNavigator IOMConfigNav, string query)
        {
            var ret = new IOMItemInfo();
            //Default visibility for an item expression is visible.
            ret.IsVisible = true;
            //Default skip flag for an item
            ret.IsToSkipByMaster = false;
            //Default unit dependent flag for an attribute
            ret.IsUnitDependent = false;
            if (IOMConfigNav != null)
            {
                // SelectSingleNode returns the first match, so if two entries share a name only
                // the first is read.
                var itemNav = IOMConfigNav.SelectSingleNode(query);
                if (itemNav != null)
                {
                    string IsVisibleNodeValue = itemNav.GetAttribute(XML_ELEM_ITEM_VISIBLE, "");
                    // A missing or empty visibility attribute or "1" means visible; any other
                    // value, such as "0", hides the item.
                    ret.IsVisible = string.IsNullOrEmpty(IsVisibleNodeValue) || IsVisibleNodeValue == "1";

                    IsVisibleNodeValue = itemNav.GetAttribute("SkipByMasterIOM", "");
                    ret.IsToSkipByMaster = IsVisibleNodeValue == "1";

                    IsVisibleNodeValue = itemNav.GetAttribute(XML_ATT_UNIT_DEPENDENT, "");
                    ret.IsUnitDependent = IsVisibleNodeValue == "1";
                }
            }

            return ret;
        }
        
    }
}
