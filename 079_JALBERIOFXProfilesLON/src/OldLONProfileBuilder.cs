/*
 * Reads a LON device profile from an XML configuration element and fills a LONProfile with its
 * header, functional blocks, network variables (NVs) and configuration properties (CPs).
 * InnerBuild drives the work: it reads the header, parses the device self-documentation string
 * into functional blocks, and pads the list so at least two blocks exist. It then calls AddPoints
 * first for NVs and then for CPs. CPs are read into a clone that shares the profile's functional
 * blocks and are then copied over, some of them wrapped as tuning CPs that link to NVs by index,
 * so the NV pass must finish first. The _countPoint field carries across both passes to tag points
 * P1, P2 and so on, and these tags are matched against items of the given network profile.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Diagnostics;


using JALBERIO.FX.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using System.Xml.XPath;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.Profiles.LON
{
    /// <summary>
    /// Extends LONProfileBuilder by overriding InnerBuild; both constructors only forward their
    /// arguments to the base class.
    /// </summary>
    public class OldLONProfileBuilder : LONProfileBuilder
    {
        #region LONProfileBuilder implementation

        public OldLONProfileBuilder(TypeBuilderEx typeBuilder, MeasureSystem measureSystem)
            : base(typeBuilder, measureSystem)
        {
        }   // end of constructor

        public OldLONProfileBuilder(TypeBuilderEx typeBuilder)
            : base(typeBuilder)
        {
        }   // end of constructor


        private int _countPoint = 0;
        /// <summary>
        /// Selects which side of a functional block token pGetFunBlockPart returns: the leading
        /// digits (Key) or the rest (Name).
        /// </summary>
        private enum EnumFuncBlockParts { Key, Name };

        /// <summary>
        /// Splits a token at its first non-digit character. For "8000Lamp", Key gives "8000" and
        /// Name gives "Lamp"; for "12", Key gives "12" and Name gives ""; for "Lamp", Key gives ""
        /// and Name gives "Lamp".
        /// </summary>
        private string pGetFunBlockPart(
            string strText,
            EnumFuncBlockParts eFuncBlockPart)
        {
            string strResult = "";

            int nDigitsCounter = 0;
            int nCharIndex = -1;

            foreach (char ch in strText)
            {
                if (char.IsDigit(ch) == false)
                {
                    // nDigitsCounter equals the index of the current character here, because it
                    // counts only the digits seen before it.
                    nCharIndex = nDigitsCounter;
                    break;
                }   // end of if

                nDigitsCounter++;
            }   // end of foreach

            if (eFuncBlockPart == EnumFuncBlockParts.Key)
            {
                if (nCharIndex != -1)
                    strResult = strText.Substring(0, nCharIndex);
                else strResult = strText;
            }
            else
            {
                if (nCharIndex != -1)
                    strResult = strText.Substring(nCharIndex);
                else strResult = "";
            }   // end of if .. else


            return strResult;
        }   // end of pGetFunBlockPart method

        /// <summary>
        /// Returns true only when every token parses as an int and no value repeats: {"0","8000"}
        /// gives true, {"0","0"} and {"x"} give false, and an empty array gives true.
        /// </summary>
        private bool pCheckKeys(string[] arrTokens)
        {
            List<int> arrKeys = new List<int>();

            int nKey = 0;

            foreach (string strKey in arrTokens)
            {
                try
                {
                    nKey = int.Parse(strKey);
                }
                catch (Exception ex)
                {
                    string ssss = ex.Message;
                    return false;
                }   // end of try .. catch

                if (arrKeys.Contains(nKey))
                    return false;

                arrKeys.Add(nKey);
            }   // end of foreach 


            return true;
        }   // end of pCheckKeys method

        /// <summary>
        /// Takes the text after the first '@' up to the next ';' (or the end) of DeviceSelfDoc and
        /// adds one block per comma-separated token, using pGetFunBlockPart for key and name. For
        /// "x@0,8000Lamp;y" it adds blocks (0, "") and (8000, "Lamp"). Without '@', IndexOf returns
        /// -1 and the whole string is used. Any exception is swallowed and gives false, leaving the
        /// blocks added before it in place.
        /// </summary>
        private bool pBuildFunctionalBlocks(LONProfile profile)
        {
            bool bSucceed = true;
            try
            {
                // get text from SelfDocumentation, part between @ and first ;
                string strText = profile.DeviceSelfDoc;
                int nPointIndex = strText.IndexOf('@');
                strText = strText.Substring(nPointIndex + 1);

                nPointIndex = strText.IndexOf(';');
                if (nPointIndex != -1)
                    strText = strText.Substring(0, nPointIndex);

                // split text to tokens (separate tokens using comma)
                string[] arrTokens = strText.Split(",".ToCharArray());

                foreach (string strToken in arrTokens)
                {
                    LONFunctionalBlock funcBlock = new LONFunctionalBlock();
                    profile.FunctionalBlocks.Add(funcBlock);

                    // get number of funcitonal block (key)
                    ulong nKey = 0;
                    // A key that does not parse, such as an empty one or one beyond ulong range,
                    // leaves nKey at 0, since TryParse sets it to 0 on failure.
                    ulong.TryParse(pGetFunBlockPart(strToken, EnumFuncBlockParts.Key), out nKey);
                    funcBlock.Key = (long)nKey;

                    // get name of funcitonal block (possible empty)
                    funcBlock.Name = pGetFunBlockPart(strToken, EnumFuncBlockParts.Name);
                }   // end of foreach

            }
            catch (Exception e)
            {
                string strErrMsg = e.Message;
                bSucceed = false;
            }   // end of try .. catch


            return bSucceed;
        }   // end of pBuildFunctionalBlocks method

        /// <summary>
        /// Returns DeviceSelfDoc with the section between the first '@' and the next ';' replaced
        /// by the current blocks' keys joined by commas, so names are dropped: "x@0,8000Lamp;y"
        /// with keys 0 and 8000 becomes "x@0,8000;y". The text from the ';' on is kept; with no
        /// ';', nothing follows the keys.
        /// </summary>
        private string pRebuildProfileSelfDoc(LONProfile profile)
        {
            string strResult = profile.DeviceSelfDoc;
            int nPointIndex = strResult.IndexOf('@');

            string strPrefix = strResult.Substring(0, nPointIndex + 1);
            string strPostfix = "";

            nPointIndex = strResult.IndexOf(';', nPointIndex);
            if (nPointIndex != -1)
                strPostfix = strResult.Substring(nPointIndex);

            StringBuilder sb = new StringBuilder();
            sb.Append(strPrefix);

            int nCounter = 0;
            foreach (LONFunctionalBlock funcBlock in profile.FunctionalBlocks)
            {
                sb.Append(funcBlock.Key);
                nCounter++;

                // Adds a comma after every key but the last.
                if (nCounter < profile.FunctionalBlocks.Count)
                    sb.Append(",");
            }   // end of foreach

            sb.Append(strPostfix);

            return sb.ToString();
        }   // end of pRebuildProfileSelfDoc method


        /// <summary>
        /// Does nothing and returns true when profileElement is null. Otherwise it also returns
        /// true in every case; the result of pBuildFunctionalBlocks is not checked, and the block
        /// padding below covers the case where it adds nothing.
        /// </summary>
        protected override bool InnerBuild(INetworkProfile networkProfile, LONProfile profile, XmlElement profileElement)
        {

            if (profileElement != null)
            {
                XmlElement profileInfo;

                // The leading "//" makes the XPath search the whole owning document, not only the
                // subtree under profileElement.
                profileInfo = (XmlElement)profileElement.SelectSingleNode("//Configuration/Profile");

                XPathNavigator xNav = profileInfo.CreateNavigator();
                _getProfileHeader(profile, xNav);

                pBuildFunctionalBlocks(profile);
                // AddPoints reads FunctionalBlocks[1] for CPs and uses 1 as the fallback index for
                // NVs, so the list is padded to at least two blocks: a node object at key 0 and a
                // primary block at key 20000.
                if (profile.FunctionalBlocks.Count == 0)
                {
                    profile.FunctionalBlocks.Add(new LONFunctionalBlock(0, "NodeObj"));
                    profile.FunctionalBlocks.Add(new LONFunctionalBlock(20000, "PrimaryFB"));
                }
                else
                {
                    if (profile.FunctionalBlocks.Count == 1)
                    {
                        profile.FunctionalBlocks.Add(new LONFunctionalBlock(20000, "PrimaryFB"));
                    }   // end of if
                }   // end of if .. else

                // Zeroed so the tags of this build start again at P1.
                _countPoint = 0;
                AddPoints(networkProfile, profile, xNav.Select("NVs"), "NV");

                // CPs are read into a separate profile that shares the same functional block
                // objects, so each can be checked and, where needed, wrapped before it lands in
                // profile.CPItems. Their LONIndex values come from the clone's CPItems count,
                // which starts from empty.
                LONProfile oProfileOfConfigurationProperties = pShallowClone(profile);
                AddPoints(networkProfile, oProfileOfConfigurationProperties, xNav.Select("CPs"), "CP");

                foreach (LONNetworkCP oLonCP in oProfileOfConfigurationProperties.CPItems)
                {
                    if (pIsNetTuningCP(oLonCP))
                    {
                        LONNetworkTuningCP oNetTuningCP = new LONNetworkTuningCP(oLonCP);
                        profile.CPItems.Add(oNetTuningCP);
                        // Only tuning CPs with constant applicability get linked NVs; the others
                        // are added without links.
                        if (oNetTuningCP.Applicability != eLONApplicability.SCPT_APPLIC_CONST)
                            continue;

                        // Select holds NV indexes separated by dots, so "3.5" links
                        // profile.NVItems[3] and profile.NVItems[5]; this relies on the NV pass
                        // having filled NVItems already.
                        string[] arrLinkedNVs = oNetTuningCP.Select.Split(".".ToCharArray());
                        foreach (string sLinkedNV in arrLinkedNVs)
                        {
                            LONNetworkNV oLonLinkedNV = (LONNetworkNV)profile.NVItems[int.Parse(sLinkedNV)];
                            oNetTuningCP.LinkedItem.Add(oLonLinkedNV);
                        }   // end of foreach
                    }
                    else profile.CPItems.Add(oLonCP);
                }   // end of foreach
            }

            return true;
        }

        /// <summary>
        /// Treats a CP as a network tuning CP when its scope is general and its resource index is
        /// one of four listed values.
        /// </summary>
        private bool pIsNetTuningCP(LONNetworkCP oLonCP)
        {
            if (oLonCP.Scope == eLONScopeCP.CP_SCOP_GENERAL &&
                (oLonCP.ResourceIndex == 48 || oLonCP.ResourceIndex == 49 ||
                oLonCP.ResourceIndex == 52 || oLonCP.ResourceIndex == 27))
                return true;
            else return false;
        }

        /// <summary>
        /// Creates an empty profile holding references to the same functional blocks in the same
        /// order, so an index into FunctionalBlocks picks the same block in both; NV and CP lists
        /// are not copied.
        /// </summary>
        private LONProfile pShallowClone(LONProfile oLonProfile)
        {
            LONProfile oLonProfileClone = new LONProfile();
            if (oLonProfileClone.FunctionalBlocks != null)
            {
                foreach (ILONFunctionalBlock oILONFunctionalBlock in oLonProfile.FunctionalBlocks)
                {
                    oLonProfileClone.FunctionalBlocks.Add(oILONFunctionalBlock);
                }   // end of foreach
            }   // end of if

            return oLonProfileClone;
        }   // end of pShallowClone method


        /// <summary>
        /// Fills the header from the ProgramID, SDString and UserCPFile child elements; SDString
        /// becomes the DeviceSelfDoc that pBuildFunctionalBlocks parses next.
        /// </summary>
        private void _getProfileHeader(LONProfile profile, XPathNavigator xNav)
        {
            profile.ProgramID = new LONProgramID(xNav.SelectSingleNode("ProgramID").Value);
            profile.DeviceSelfDoc = xNav.SelectSingleNode("SDString").Value;
            profile.CPUserFile = xNav.SelectSingleNode("UserCPFile").Value;
        }

        private int pGetFunctionalIndexFromSelfDoc(string strSelfDoc)
        {
            string strFuncIndex = null;
            int index = 1;

            int pointIndex = strSelfDoc.IndexOf('|');
            int poundSignIndex = strSelfDoc.IndexOf('#');

            if ((strSelfDoc.IndexOf('@') == 0) && ((pointIndex != -1) || (poundSignIndex != -1)))
            {
                if (pointIndex != -1)
                    strFuncIndex = strSelfDoc.Substring(1, pointIndex - 1);
                else
                {
                    if (poundSignIndex != -1)
                        strFuncIndex = strSelfDoc.Substring(1, poundSignIndex - 1);
                }

                try
                {
                    index = int.Parse(strFuncIndex);
                }
                catch (Exception e)
                {
                    string strErrMsg = e.Message;
                    index = 1;
                }
            }

            return index;
        }

        /// <summary>
        /// Moves to the first node the iterator matched (the NVs or CPs element) and turns each of
        /// its child elements into a point added to profile. A point whose tag matches a visible
        /// item in networkProfile is linked to that item; otherwise it gets its own type, and a CP
        /// also gets a stored value.
        /// </summary>
        private void AddPoints(INetworkProfile networkProfile, LONProfile profile, XPathNodeIterator iterator, string itemType)
        {
            LONNetworkFactory oLONFactory = new LONNetworkFactory(this.MeasureSystem);

            iterator.MoveNext();
            iterator = iterator.Current.Select("*");

            while (iterator.MoveNext())
            {
                // The counter is an instance field, so tags run on across the NV and CP calls
                // (P1..Pn for NVs, then Pn+1.. for CPs); InnerBuild resets it for each build.
                _countPoint++;
                string tag = "P" + _countPoint;

                // The cast requires networkProfile to be a NetworkProfile.
                INetworkItem item = ((NetworkProfile)networkProfile).RetrieveItem(tag);

                XPathNavigator nav = iterator.Current;

                LONNetworkItem point = null;
                if (itemType == "NV")
                    point = new LONNetworkNV();
                else
                    point = new LONNetworkCP(eLONApplicability.SCPT_APPLIC_CONFIG, eLONScopeCP.CP_SCOP_INODE);

                // An element whose Visible value is false becomes a system variable.
                bool IsSystemVariable = !nav.SelectSingleNode("Visible").ValueAsBoolean;
                point.IsSystemVariable = IsSystemVariable;

                if ((item == null) || !((NetworkItem)item).IsVisible)
                {
                    // Only unmatched CPs are permanent and take a value from the Value element;
                    // unmatched NVs get a type but no value.
                    point.IsPermanent = (itemType == "CP" ? true : false);
                    point.Type = _typeBuilder.Build(nav.SelectSingleNode("SNVTType").Value);
                    if (point.IsPermanent)
                        point.Value = point.Type.CreateValue(nav.SelectSingleNode("Value").Value);
                }
                else
                {
                    point.NetworkItem = item;
                }

                // CPs carry no Direction element and stay "Input".
                string direction = "Input";
                if (itemType == "NV")
                {
                    direction = nav.SelectSingleNode("Direction").Value;
                    if (!IsSystemVariable)
                    {
                        XPathNavigator nodeSISDN = nav.SelectSingleNode("SISD");

                        string strSISD = "";
                        if (nodeSISDN != null)
                            strSISD = nodeSISDN.Value;

                        point.SelfDocumentation = strSISD;

                        int funcBlockIndex = pGetFunctionalIndexFromSelfDoc(strSISD);
                        // An index past the end of the block list is written to the debug output
                        // and replaced by 1, which InnerBuild makes sure exists.
                        if (funcBlockIndex >= profile.FunctionalBlocks.Count)
                        {
                            string strMsg =
                                "Error in item " + nav.Name + "! Functional blocks with index " + funcBlockIndex + " doesn't exists";
                            Debug.WriteLine(strMsg);
                            funcBlockIndex = 1;
                        }   // end of if

                        point.FunctionalBlock = profile.FunctionalBlocks[funcBlockIndex];
                    }
                    else
                    {
                        point.FunctionalBlock = profile.FunctionalBlocks.GetSystemFunctionalBlock();
                    }
                }
                else
                {
                    if (!IsSystemVariable)
                    {
                        XPathNavigator nodeSISDN = nav.SelectSingleNode("SISD");

                        string strSISD = "";
                        if (nodeSISDN != null)
                            strSISD = nodeSISDN.Value;

                        point.SelfDocumentation = strSISD;

                        // Non-system CPs always join the block at index 1, which is the primary
                        // block whenever InnerBuild had to pad the list.
                        point.FunctionalBlock = profile.FunctionalBlocks[1];
                    }
                }

                // Read again for every point, system ones included, so the factory parses the
                // self-documentation whenever an SISD element exists; for non-system points this
                // sets the same text as above.
                XPathNavigator selfDocNode = nav.SelectSingleNode("SISD");
                if (selfDocNode != null)
                {
                    point.SelfDocumentation = selfDocNode.Value;

                    if (point is LONNetworkCP)
                    {
                        oLONFactory.ParseringSelfDocumentation((LONNetworkCP)point);
                    }
                    else oLONFactory.ParseringSelfDocumentation((LONNetworkNV)point);
                }

                // Any Direction value other than "Input" or "Output" maps to InputOutput.
                switch (direction)
                {
                    case "Input":
                        point.Direction = JALBERIO.Common.Items.eDirection.Input;
                        break;
                    case "Output":
                        point.Direction = JALBERIO.Common.Items.eDirection.Output;
                        break;
                    default:
                        point.Direction = JALBERIO.Common.Items.eDirection.InputOutput;
                        break;
                }

                // The point is named after its XML element.
                var pointName = nav.Name;
                point.Name = pointName;
                point.OnTheNetwork = true;

                // LONIndex is the point's position in its list, taken before the add, so the first
                // NV gets 0 and the second gets 1.
                if (itemType == "NV")
                {
                    point.LONIndex = profile.NVItems.Count;
                    profile.NVItems.Add((ILONNetworkNV)point);
                }
                else
                {
                    point.LONIndex = profile.CPItems.Count;
                    profile.CPItems.Add((ILONNetworkCP)point);
                }

            }   // end of while
        }   // end of AddPoints method

        #endregion
   
    }   // end of OldLONProfileBuilder class
}   // end of JALBERIO.FX.Profiles.LON namespace
