using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Linq;
using System.Xml;
using System.Windows.Forms;
using XPath = System.Xml.XPath;

using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Application;


using JALBERIO.FX.Common;
using JALBERIO.FX.Devices;
using JALBERIO.FX.WordComponent;




namespace JALBERIO.FX.Profiles.N2
{
    /// <summary>
    /// Builds nFX profiles
    /// </summary>
    public class N2FXProfileBuilder : N2ProfileBuilder
    {
        #region Members

        /// <summary>
        /// Element name shared by Save and InnerBuild, so changing it here changes both what is
        /// written and what is read back.
        /// </summary>
        public const string XML_RECORD = "Records";
#endregion

        #region Constructors

        /// <summary>
        /// Create a new builder instance
        /// </summary>
        /// <param name="deviceName">Device name</param>
        /// <param name="firmware">Firmware version</param>
        public N2FXProfileBuilder(string deviceName, string firmware)
            : base(deviceName, firmware)
        {
        }

        /// <summary>
        /// Create a new builder instance
        /// </summary>
        public N2FXProfileBuilder()
        {
        }
        #endregion

        #region Override Public methods
        /// <summary>
        /// Builds an nFX profile from a network profile
        /// </summary>
        /// <param name="networkProfile">Network profile used for getting the items</param>
        /// <returns>The new nFX profile</returns>
        public IN2FXProfile Build(INetworkProfile networkProfile)
        {
            IN2FXProfile n2Profile = new N2FXProfile();

            FastMap(networkProfile, n2Profile);

            return n2Profile;
        }

        /// <summary>
        /// Builds an nFX profile
        /// </summary>
        /// <param name="networkProfile">Network profile used for getting the items</param>
        /// <param name="element">XmlElement</param>
        /// <exception cref="N2Exception">Thrown when element is null</exception>
        public IN2FXProfile Build(INetworkProfile networkProfile, XmlElement element)
        {
            IN2FXProfile profile = new N2FXProfile();

            // The element is required because InnerBuild reads the Records child from it.
            if (element == null)
            {
                throw new N2Exception("XmlElement parameter cannot be null");
            }

            InnerBuild(networkProfile, profile, element);

            return profile;
        }
        /// <summary>
        /// Saves the structured custom points
        /// </summary>
        /// <param name="oProfile">Profile to save</param>
        /// <returns>The profile node, or null when there is nothing to save</returns>
        public virtual XmlNode Save(IN2FXProfile oProfile)
        {
            if (oProfile == null)
                return null;

            XmlDocument xmlN2Profile = null;
            XmlNode xmlN2ProfileNode;
            XmlNode xmlRecords;
            XmlNode xmlRecord;
            XmlAttribute xmlAttribute;

            bool props = false;

            // The base writes its own profile content first. When it returns null, a new document
            // and root node are created so the records still have somewhere to go.
            xmlN2ProfileNode = base.Save(oProfile);

            if (xmlN2ProfileNode == null)
            {
                xmlN2Profile = new XmlDocument();
                xmlN2ProfileNode = xmlN2Profile.CreateNode(XmlNodeType.Element, XML_N2PROFILE, "");
            }
            else
            {
                xmlN2Profile = xmlN2ProfileNode.OwnerDocument;
                // Base content alone is enough to return a node, even if no custom point is on the
                // network.
                props = true;
            }

            xmlRecords = xmlN2Profile.CreateNode(XmlNodeType.Element, XML_RECORD, "");

            // Loads Custom Structured Points
            foreach (ICustomPoint oCustomPoint in oProfile.CustomPoints)
            {
                // Only points marked OnTheNetwork are written. The cast means every value must be
                // a CustomPoint.
                if ( ((CustomPoint)oCustomPoint).OnTheNetwork)
                {
                    //                        [..]  Create Element and Set Attributes PointKey and Reference    
                    xmlRecord = xmlRecords.AppendChild(xmlN2Profile.CreateNode(XmlNodeType.Element, "Record", ""));

                    xmlAttribute = xmlRecord.Attributes.Append(xmlN2Profile.CreateAttribute("PointKey"));
                    xmlAttribute.Value = oCustomPoint.Item.PointKey;

                    xmlAttribute = xmlRecord.Attributes.Append(xmlN2Profile.CreateAttribute("PointReference"));
                    // An item with a negative export index gets a reference built from two zero
                    // bytes.
                    xmlAttribute.Value = pBuildItemReference(((CustomPoint)oCustomPoint).Item, DeviceName, FirmwareVersion);

                    props = true;
                }
            }

            // No custom points and no values loaded -> returns null
            if ( ! props)
            {
                // Null means neither the base nor any on-network custom point produced content.
                // The caller gets no empty profile node.
                return null;
            }

            // When base content exists, Records is appended even if it has no Record children.
            xmlN2ProfileNode.AppendChild(xmlRecords);

            return xmlN2ProfileNode;
        }
#endregion

#region Protected Methods

        protected void FastMap(INetworkProfile networkProfile, IN2FXProfile n2Profile)
        {
            // The base mapping runs first, then NVs, then CPs. Both loops cast to NetworkProfile,
            // so only that concrete type is accepted.
            base.FastMap(networkProfile, n2Profile);

            // NVs
            for (int i = 0; i < ((NetworkProfile)networkProfile).NVs.Count; i++)
            {
                pAddPoint(n2Profile, ((NetworkProfile)networkProfile).NVs[i]);
            }

            // CPs
            for (int i = 0; i < ((NetworkProfile)networkProfile).CPs.Count; i++)
            {
                pAddPoint(n2Profile, ((NetworkProfile)networkProfile).CPs[i]);
            }
        }

        /// <summary>
        /// Builds an N2 profile based on a network profile and a xml element
        /// </summary>
        /// <param name="networkProfile">Network profile used for getting the items</param>
        /// <param name="profile">Profile that will be filled depending on the xmlelement</param>
        /// <param name="element">Xml element with the profile configuration</param>
        /// <returns>The result of the base build, or true when a record was not loaded</returns>
        protected virtual bool InnerBuild(INetworkProfile networkProfile, IN2FXProfile profile, XmlElement element)
        {
            XmlAttributeCollection xmlAttributeCol;
            XmlElement xmlRecords;

            // Starts from the base result. It is set to true when a stored key does not resolve to
            // a structured item.
            bool result = base.InnerBuild(networkProfile, profile, element);


            //  Loads custom structured points
            xmlRecords = (XmlElement)element.SelectSingleNode(XML_RECORD);

            if (xmlRecords != null)
            {
                for (int i = 0; i < xmlRecords.ChildNodes.Count; i++)
                {
                    xmlAttributeCol = xmlRecords.ChildNodes[i].Attributes;
                    
                    // Any exception in one record skips only that record and leaves result
                    // unchanged. This covers a missing PointKey or PointReference attribute and a
                    // non-element child whose Attributes is null.
                    try
                    {
                        INetworkItem item = ((NetworkProfile)networkProfile).RetrieveItem(xmlAttributeCol["PointKey"].Value);

                        if ( item != null && item.Type is IStructType)
                        {
                            CustomPoint customPoint = new CustomPoint(item);
                            customPoint.OnTheNetwork = true;
                            // The stored reference string is kept as RecordID rather than rebuilt
                            // from the item.
                            customPoint.RecordID = xmlAttributeCol["PointReference"].Value;

                            profile.CustomPoints.Add(customPoint);
                        }
                        else
                        {
                            result = true;
                        }
                    }
                    catch { }  // catch is empty because the if condition validates if Item is in the configuration
                }
            }
            return result;
        }

        /// <summary>
        /// The configuration instance is looked up for every item, using this builder's device name
        /// and firmware.
        /// </summary>
        private void pAddPoint(IN2FXProfile n2Profile, INetworkItem item)
        {
            //1. Load configuration profile file 
            XmlConfigurationN2Profile xmlConfigurationN2Profile = XmlConfigurationN2Profile.GetInstance(DeviceName, FirmwareVersion);

            //2. Get Structured Item Node from the type numeric id
            if (item.Type is IStructType)
            {
                // Structured-item nodes are keyed by the type's numeric ID written as a decimal
                // string.
                XmlNode nodeStructuredItem = xmlConfigurationN2Profile.GetNodeStructuredItem(Convert.ToString(item.Type.NumericID));

                if (nodeStructuredItem != null)
                {
                    //3. Get OnTheNetwork -> include in profile when "1"
                    XmlAttributeCollection xmlAttributeCollection = nodeStructuredItem.Attributes;
                    // A missing OnTheNetwork attribute throws here, because nothing in this method
                    // catches it. Only the exact value "1" adds the point.
                    if (Convert.ToString(xmlAttributeCollection["OnTheNetwork"].Value) == "1")
                    {
                        ICustomPoint oCustomPoint = new CustomPoint(item);
                        ((CustomPoint)oCustomPoint).OnTheNetwork = true;

                        // The key is the item's PointKey, so the item must be a NetworkItem.
                        n2Profile.CustomPoints.Add(oCustomPoint);
                    }
                }            
            }
        }






        /// <summary>
        /// Builds the reference of an item
        /// </summary>
        /// <param name="item">Item to build the reference</param>
        /// <param name="deviceName">Device name</param>
        /// <param name="firmwareVersion">Firmware version</param>
        /// <returns>The item reference as a hex string</returns>
        public string pBuildItemReference(INetworkItem item, string deviceName, string firmwareVersion)
        {
            byte[] result = null;

            bool IsDistribuitedApplicationDevice = pIsDistribuitedApplication(deviceName, firmwareVersion);

            if (item == null)
            {
                throw new N2Exception("Parameter item cannot be NULL");
            }

            // A negative export index means there is no exported reference to build.
            if (item.ExportIndex >= 0)
            {
                // Distributed-application devices use the New format. Every other device type uses
                // Compact.
                if (IsDistribuitedApplicationDevice)
                {
                    result = ExportManager.BuildNetworkitemReference(item, eCDBApplicationFormat.Switch);
                }
                else
                {
                    result = ExportManager.BuildNetworkitemReference(item, eCDBApplicationFormat.Standalone);
                }
            }
            else
            {
                result = new byte[2];
                result[0] = 0;
                result[1] = 0;
            }

            return ExportManager.ByteToHex(result);
        }


        /// <summary>
        /// A device is built on every call, and Save calls this once for each on-network custom
        /// point. It returns true only for ApdDA.
        /// </summary>
        public bool pIsDistribuitedApplication(string deviceName, string firmwareVersion)
        {
            // 1 Create Device from deviceName
            ApdDeviceBuilder oDeviceBuilder = new ApdDeviceBuilder();
            Device oDevice = null;

            oDevice = oDeviceBuilder.Build(deviceName, firmwareVersion);

            // 2 Validate Distribuited Application    
            return ( (eDeviceType.ApdDA == oDevice.DeviceType) ? true : false );
        }
        #endregion




    }

    /// <summary>
    /// Builds a nFX profile from a 3.4.11 CDB file
    /// </summary>
    public class OldN2ProfileBuilder : N2FXProfileBuilder
    {
        /// <summary>
        /// Builds a 3.4.11 profile based on a CDB file
        /// </summary>
        public OldN2ProfileBuilder()
            : this(false)
        {
        }
        /// <summary>
        /// The counter lives on the instance, so a second build with the same builder continues
        /// numbering from P(n+1).
        /// </summary>
        private int _countPoint = 0;
        private bool _loadSchedulerAsCustomPoints = false;
        /// <summary>
        /// Builds a 3.4.11 profile based on a CDB file
        /// </summary>
        /// <param name="loadSchedulerAsCustomPoint">Load Scheduler as custom point or locked point</param>
        public OldN2ProfileBuilder(bool loadSchedulerAsCustomPoint)
            : base("", "")
        {
            _loadSchedulerAsCustomPoints = loadSchedulerAsCustomPoint;
        }
        /// <summary>
        /// Builds an N2 profile based on a network profile and a xml element
        /// </summary>
        /// <param name="networkProfile">Network profile used for getting the items</param>
        /// <param name="profile">Profile that will be filled depending on the xmlelement</param>
        /// <param name="element">Xml element with the profile configuration</param>
        /// <returns>Always true</returns>
        protected override bool InnerBuild(INetworkProfile networkProfile, IN2FXProfile profile, XmlElement element)
        {
            if (element != null)
            {
                // The absolute path searches the whole document. If no Configuration/Profile
                // exists, n2Profile is null and CreateNavigator throws.
                XmlElement n2Profile = (XmlElement)element.SelectSingleNode("//Configuration/Profile");

                XPath.XPathNavigator nav = n2Profile.CreateNavigator();

                //Points
                AddPoints(networkProfile, profile, nav.Select("NVs"));
                // NVs must be read before CPs. Keys P1, P2, … are handed out in this order, so it
                // must match the keys in the network profile.
                AddPoints(networkProfile, profile, nav.Select("CPs"));
            }
            // Always true, unlike the base, which reports records it could not load.
            return true;
        }

        private void AddPoints(INetworkProfile networkProfile, IN2FXProfile profile, XPath.XPathNodeIterator iterator)
        {
            // Only the first matching NVs or CPs element is used.
            iterator.MoveNext();
            iterator = iterator.Current.Select("*");
            while (iterator.MoveNext())
            {
                // The counter advances for every child, even when no item is found, so each key
                // stays tied to its position in the file.
                _countPoint++;
                string pointKey = "P" + _countPoint;
                XPath.XPathNavigator itemNav;

                // Get Item from network profile
                INetworkItem networkItem = ((NetworkProfile)networkProfile).RetrieveItem(pointKey);
                itemNav = iterator.Current;
                
                // Multiple SNVT but relation one-to-one between network items
                if (networkItem != null)
                    _addPointRecursive(profile, itemNav, networkItem);
            }
        }

        private void _addPointRecursive(IN2FXProfile profile, XPath.XPathNavigator current, INetworkItem networkItem)
        {
            string longName;
            string shortName;
            ushort objectNumber;
            N2Types n2types;
            N2Region region;
            N2Point oPoint;
            eSpecialType specialType; 
 
            XPath.XPathNavigator node;
            XPath.XPathNodeIterator itemParentNodes;

            
            // Structured items recurse into their fields. A scheduler is added as one custom point
            // only when the flag is set, and is skipped otherwise.
            if (networkItem.Type is IStructType)
            {
                specialType = SNVTTypeBuilder.GetSpecialType(networkItem.Type);

                if (specialType != eSpecialType.eSpecialType_Scheduler)
                {
                    //  Long Process: visit each registerd item per type structType SNVT_....
                    //  For each discovery item in the list call recursive method _addPointRecursive
                    foreach (INetworkItem field in ((IStructItem)networkItem).Fields)
                    {
                        node = null;

                        // Other fields take the first matching child. "Value" fields take the last
                        // one, because the loop leaves node on the final match. With no match,
                        // node stays null.
                        if (field.Name != "Value")
                            node = current.SelectSingleNode(field.Name);
                        else
                        {
                            itemParentNodes = current.Select(field.Name);

                            while (itemParentNodes.MoveNext())
                            {
                                node = itemParentNodes.Current;
                            }
                        }
                            _addPointRecursive(profile, node, field);
                    }

                    return;
                }

                else if (_loadSchedulerAsCustomPoints)
                {

                    CustomPoint customPoint = new CustomPoint(networkItem);
                    customPoint.OnTheNetwork = true;
                    // A missing RefExport element throws here, and this branch has no catch.
                    customPoint.RecordID = shortName = ((XPath.XPathNavigator)(current.SelectSingleNode("RefExport"))).Value;


                    profile.CustomPoints.Add(customPoint);
                }
            }
            else
            {
                // A missing N2_Region or N2_ObjNumber, or a value that does not convert to its
                // type, skips only this point.
                try
                {
                    // Exception on the N2_Region
                    n2types = (N2Types)((XPath.XPathNavigator)(current.SelectSingleNode("N2_Region"))).ValueAs(typeof(int));
                    objectNumber = (ushort)((XPath.XPathNavigator)(current.SelectSingleNode("N2_ObjNumber"))).ValueAs(typeof(ushort));

                    XPath.XPathNavigator longNameNav = current.SelectSingleNode("N2_LongName");
                    // Long Name
                    if (longNameNav != null)
                    {
                        longName = longNameNav.Value;
                    }
                    else
                    {
                        // Generated names are checked only against points already in the profile,
                        // so the order in which points are added decides which ones get suffixes.
                        longName = Utility.CalculateLongNameUnique(profile, networkItem.Name, networkItem.PointKey);
                    }

                    XPath.XPathNavigator shortNameNav = current.SelectSingleNode("N2_ShortName");
                    // Short Name
                    if (shortNameNav != null)
                    {
                        shortName = shortNameNav.Value;
                    }
                    else
                    {
                        shortName = Utility.CalculateShortNameUnique(
                            profile,
                            networkItem,
                            networkItem.PointKey
                            );
                    }

                    if (networkItem != null)
                    {
                        // N2_Region is used as an index to pick the region the point is stored
                        // under.
                        region = (N2Region) ((N2FXProfile)profile).GetRegionFromIndex(n2types);

                        oPoint = new N2Point(networkItem);
                        oPoint.Region = region;
                        oPoint.ShortName = shortName;
                        oPoint.LongName = longName;
                        oPoint.ObjectNumber = objectNumber;
                        oPoint.OnTheNetwork = true;

                        // Points are keyed by PointKey within their region.
                        region.AddPoint(oPoint);
                    }
                }
                catch { }   // Catch is empty because in old cdbs some points don't have this attributes
            }
        }





    }



    /// <summary>
    /// Helper methods for N2 point names
    /// </summary>
    public static class Utility
    {
        #region Shared
        /// <summary>
        /// Calculates the point long name making sure the long name will be unique if needed
        /// </summary>
        /// <param name="n2Profile">Profile holding the points</param>
        /// <param name="pointName">Point name</param>
        /// <param name="pointKey">Point key</param>
        /// <returns>The long name</returns>
        public static string CalculateLongNameUnique(IN2Profile n2Profile, string pointName, string pointKey)
        {
            N2Point fpN2Point;
            string result;
            
            // Spec 3.4.11 Section 2.2.7
            if (pointName.Count() > 24)
            {
                // Long names are limited to 24 characters.
                result = pointName.Substring(0, 24);
            }
            else
            {
                result = pointName;
            }

            // Only a name collision triggers the suffix, which is the colliding point's region
            // name, "_", and this key's position.
            fpN2Point = (N2Point)((N2Profile)n2Profile).GetPointFromLongName(result);

            if (fpN2Point != null)
            {                
                string appendName = fpN2Point.Region.Name 
                    + "_" + ((N2Profile)n2Profile).GetPointPosition(pointKey);

                // A 24-character name keeps its length by overwriting its tail. For example,
                // suffix "AI_5" replaces the last 4 characters. A shorter name gets the suffix
                // appended whole, so a 22-character name becomes 26.
                if (result.Length == 24)
                {
                    result = result.Substring(0, 24 - appendName.Length) + appendName;
                }
                else
                {
                    result += appendName;
                }
            }

            return result;
        }

        /// <summary>
        /// Calculates the point short name making sure the short name will be unique if needed
        /// </summary>
        /// <param name="n2Profile">Profile holding the points</param>
        /// <param name="item">Network item</param>
        /// <param name="pointKey">Point key</param>
        /// <returns>The short name</returns>
        public static string CalculateShortNameUnique(IN2Profile n2Profile, INetworkItem item, string pointKey)
        {
            N2Point fpN2Point;
            string result;
            // The item must implement IApplicationItem.
            string name = ((IApplicationItem)item).CompleteName;
            string prefix = null;
            string short2 = string.Empty;
            string filter = string.Empty;
            string vowel;

            // Spec 3.4.11 Section 2.2.8
            // Trim Name(1,3):NVI|NVO|CP|NCI

            if (name.Length >= 3 && name.Substring(0, 3).ToUpper() == "NVI")
            {
                // Prefix matching ignores case, and the first match wins. "NCI" is checked after
                // "CP".
                result = name.Substring(3);
            }
            else if (name.Length >= 3 && name.Substring(0, 3).ToUpper() == "NVO")
            {
                result = name.Substring(3);
            }
            else if (name.Length >= 2 && name.Substring(0, 2).ToUpper() == "CP")
            {
                result = name.Substring(2);
            }
            else if (name.Length >= 3 && name.Substring(0, 3).ToUpper() == "NCI")
            {
                result = name.Substring(3);
            }
            else
            {
                result = name;
            }

            // Calculates the prefix
            if (item is NetworkNV)
            {
                if (((IApplicationItem)item).Direction == eDirection.Input)
                    prefix = "I";
                else
                    prefix = "O";
            }
            else if (item is NetworkCP)
            {
                prefix = "P";
            }
            else
            {
                prefix = "X";
            }

            // if is greater than 7, 
            // reduce words in to new name: es. tr002cld -> tr2cl
            // otherwise, concat with prefix

            if (result.Length > 7)
            {
                // Vowels are dropped and the kept letters are uppercased until 7 remain. For
                // example, "TEMPSETPOINT" keeps T,M,P,S,T,P,N, giving "TMPSTPN" and, with prefix
                // O, "OTMPSTPN".
                for (int i = 0; i < result.Length; i++)
                {
                    vowel = result.Substring(i, 1).ToUpper();
                    if (vowel != "A" && vowel != "E" && vowel != "I" && vowel != "O" && vowel != "U")
                    {
                        filter = filter + vowel;
                    }

                    if (filter.Length == 7)
                    {
                        short2 = prefix + filter;
                        break;
                    }
                    else if (filter.Length + result.Length - i <= 7)
                    {
                        short2 = prefix + filter + result.Substring(i, result.Length - i);
                        break;
                    }
                }
            }
            else
            {
                // A name of 7 characters or fewer keeps its original case.
                short2 = prefix + result;
            }

            // Check unique
            fpN2Point = (N2Point)((N2Profile)n2Profile).GetPointFromShortName(short2);

            if (fpN2Point != null)
            {
                // if is not unique, append region name and point position
                string appendName = fpN2Point.Region.Name
                    + "_" + ((N2Profile)n2Profile).GetPointPosition(pointKey);

                // The result is held to 8 characters by overwriting the tail. For example,
                // "OTMPSTPN" with suffix "AI_5" becomes "OTMPAI_5"; a shorter name keeps all of
                // its letters that fit. The suffixed name is not checked again.
                short2 = short2.Substring(0, Math.Min(short2.Length, 8 - appendName.Length)) + appendName;
            }

            return short2;
        }


        /// <summary>
        /// Gets the current directory where the dll is located
        /// </summary>
        /// <returns>The directory of the executing assembly</returns>
        public static string GetCurrentDirectory()
        {
            System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            string fileName = assembly.Location;
            // Cutting at the last backslash assumes a Windows path.
            int endFileName = fileName.LastIndexOf(@"\");
            fileName = fileName.Substring(0, endFileName);

            return fileName;
        }
        #endregion
    }
}
