/*
 * Static helpers for LON profiles that keep no state between calls. It converts numeric values
 * between measure systems so that unit offsets cancel, and tests whether an item is a specific
 * Standard-scope tuning CP by its ResourceIndex. Many members build a fresh SI LONProfileHelper
 * and forward the call. Others build and read NV self-documentation strings of the form
 * "@<block>|<member>", optionally followed by ";alias". They also parse CP and NV self
 * documentation back into item properties. DeConvert turns a profile into a detached XML Profile
 * element with NVs and CPs sorted by LONIndex, which XifBuilder reads to write its text file.
 */
#region Using Directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Xml;

#endregion Using Directives

namespace JALBERIO.FX.Profiles.LON
{
    public static class Utility
    {
        /// <summary>
        /// CP self documentation is split on this character, and its fields are read purely by
        /// position: 0 to 3, plus 6 when present.
        /// </summary>
        private const char CP_SELFDOC_SEPARATOR = ',';

        /// <summary>
        /// Returns f(v) - f(0) for the unit that measureSystem selects for type, so a fixed offset
        /// cancels and only the scale is applied. For a unit whose ConvertFromBaseSIUnit is 1.8x +
        /// 32, an internal 10 gives 50 - 32 = 18 rather than 50. The UnitsOfMeasures entry must
        /// exist and its Unit must be an IPhysicalUnit, otherwise the lookup or cast throws.
        /// </summary>
        public static double ConvertFromInternalValueToMeasureSystem(JALBERIO.Common.UoM.eMeasureSystem measureSystem, JALBERIO.Common.Types.INumericType type, JALBERIO.Common.Types.INumericValue value)
        {
            JALBERIO.Common.UoM.IPhysicalUnit internalUnit = (JALBERIO.Common.UoM.IPhysicalUnit)type.UnitsOfMeasures[measureSystem].Unit;

            double value1 = internalUnit.ConvertFromBaseSIUnit(value.InternalValue);
            double value2 = internalUnit.ConvertFromBaseSIUnit(0);

            //If there is an Offset value it should be subtracted from the converted value
            return value1 - value2;
        }


        /// <summary>
        /// Converts from measureSystem's unit through base SI into the SI system's unit, then
        /// subtracts the same path applied to 0. With fromUnit.ConvertToBaseSIUnit(y) = (y - 32) /
        /// 1.8 and an identity toUnit, 50 maps to 10 and 0 to -17.78, giving 27.78, which equals 50
        /// / 1.8.
        /// </summary>
        public static double ConvertFromMeasureSystemToInternalValue(JALBERIO.Common.UoM.eMeasureSystem measureSystem, JALBERIO.Common.Types.INumericType type, double value)
        {
            double val;
            JALBERIO.Common.UoM.IPhysicalUnit fromUnit = (JALBERIO.Common.UoM.IPhysicalUnit)type.UnitsOfMeasures[measureSystem].Unit;
            JALBERIO.Common.UoM.IPhysicalUnit toUnit = (JALBERIO.Common.UoM.IPhysicalUnit)type.UnitsOfMeasures[JALBERIO.Common.UoM.eMeasureSystem.SI].Unit;

            double volt = fromUnit.ConvertToBaseSIUnit(value);
            double volt1 = toUnit.ConvertFromBaseSIUnit(volt);

            double unit2 = fromUnit.ConvertToBaseSIUnit(0);
            double volt2 = toUnit.ConvertFromBaseSIUnit(unit2);

            //If there is an Offset value it should be subtracted from the converted value
            val = volt1 - volt2;
            
            return val;
        }

        /// <summary>
        /// Returns true only for an ILONTuningCP of Standard scope whose ResourceIndex is 52; null,
        /// NVs and CPs of other scopes give false.
        /// </summary>
        public static bool IsCPMinSenTime(JALBERIO.Common.Network.LON.ILONNetworkItem oLonItem)
        {
            if (oLonItem == null) { return false; }

            if (oLonItem is JALBERIO.Common.Network.LON.ILONTuningCP)
            {
                JALBERIO.Common.Network.LON.ILONTuningCP oLonTuningCP = (JALBERIO.Common.Network.LON.ILONTuningCP)oLonItem;
                if (oLonTuningCP.Scope == JALBERIO.Common.Network.LON.eLONScopeCP.Standard && oLonTuningCP.ResourceIndex == 52)
                {
                    return true;
                }
            }
            return false;
        }

        

        /// <summary>
        /// Same test as IsCPMinSenTime, matching ResourceIndex 49.
        /// </summary>
        public static bool IsSendHeartBeat(JALBERIO.Common.Network.LON.ILONNetworkItem oLonItem)
        {
            if (oLonItem == null) { return false; }

            if (oLonItem is JALBERIO.Common.Network.LON.ILONTuningCP)
            {
                JALBERIO.Common.Network.LON.ILONTuningCP oLonTuningCP = (JALBERIO.Common.Network.LON.ILONTuningCP)oLonItem;
                if (oLonTuningCP.Scope == JALBERIO.Common.Network.LON.eLONScopeCP.Standard && oLonTuningCP.ResourceIndex == 49)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Same test as IsCPMinSenTime, matching ResourceIndex 48.
        /// </summary>
        public static bool IsReceiveHeartBeat(JALBERIO.Common.Network.LON.ILONNetworkItem oLonItem)
        {
            if (oLonItem == null) { return false; }

            if (oLonItem is JALBERIO.Common.Network.LON.ILONTuningCP)
            {
                JALBERIO.Common.Network.LON.ILONTuningCP oLonTuningCP = (JALBERIO.Common.Network.LON.ILONTuningCP)oLonItem;
                if (oLonTuningCP.Scope == JALBERIO.Common.Network.LON.eLONScopeCP.Standard && oLonTuningCP.ResourceIndex == 48)
                {
                    return true;
                }
            }
            return false;
        }
        
        /// <summary>
        /// Same test as IsCPMinSenTime, matching ResourceIndex 27.
        /// </summary>
        public static bool IsCOV(JALBERIO.Common.Network.LON.ILONNetworkItem oLonItem)
        {
            if (oLonItem == null) { return false; }

            if (oLonItem is JALBERIO.Common.Network.LON.ILONTuningCP)
            {
                JALBERIO.Common.Network.LON.ILONTuningCP oLonTuningCP = (JALBERIO.Common.Network.LON.ILONTuningCP)oLonItem;
                if (oLonTuningCP.Scope == JALBERIO.Common.Network.LON.eLONScopeCP.Standard && oLonTuningCP.ResourceIndex == 27)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Each wrapper from here to CalculateLONNameUnique builds a new LONProfileHelper over the
        /// given profile with the measure system fixed to SI and forwards the call. Nothing is
        /// cached, so every call works on the profile's current contents.
        /// </summary>
        public static void AssignResourceIndex(JALBERIO.Common.Network.LON.ILONProfile oLONProfile)
        {
            new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).AssignResourceIndex();
        }

        public static int GetLonIndexMaxValueNVs(JALBERIO.Common.Network.LON.ILONProfile oLONProfile)
        {
            return new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).GetLonIndexMaxValueNVs();
        }

        public static int GetLonIndexMaxValueCPs(JALBERIO.Common.Network.LON.ILONProfile oLONProfile)
        {
            return new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).GetLonIndexMaxValueCPs();
        }

        /// <summary>
        /// The result is cast to LONNetworkItem; a null result passes through as null, and an
        /// object of another class throws InvalidCastException.
        /// </summary>
        public static LONNetworkItem GetLonNVFromLonIndex(JALBERIO.Common.Network.LON.ILONProfile oLONProfile, int nLonIndex)
        {
            return (LONNetworkItem)new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).GetLonNVFromLonIndex(nLonIndex);
        }

        public static LONNetworkItem GetLONNetworkItemFromLONName(JALBERIO.Common.Network.LON.ILONProfile oLONProfile, string lonName)
        {
            return (LONNetworkItem)new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).GetLONNetworkItemFromLONName(lonName);
        }

        public static void CompactLonIndexes(JALBERIO.Common.Network.LON.ILONProfile oLONProfile)
        {
            new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).CompactLonIndexes();
        }

        public static int GetLONSystemItemPosition(JALBERIO.Common.Network.LON.ILONNetworkNV oLonNV, JALBERIO.Common.Network.LON.ILONProfile oLONProfile)
        {
            return new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).GetLONSystemItemPosition(oLonNV);
        }

        public static int GetLONSystemItemPosition(JALBERIO.Common.Network.LON.ILONNetworkCP oLonCP, JALBERIO.Common.Network.LON.ILONProfile oLONProfile)
        {
            return new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).GetLONSystemItemPosition(oLonCP);
        }

        public static bool IsNVSelfDocUnique(JALBERIO.Common.Network.LON.ILONNetworkNV oLonNV, JALBERIO.Common.Network.LON.ILONProfile oLONProfile)
        {
            return new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).IsNVSelfDocUnique(oLonNV);
        }

        /// <summary>
        /// The helper's out value is cast to LONNetworkCP after the call; null stays null, and any
        /// other class throws InvalidCastException.
        /// </summary>
        public static bool MustCreateLonCPMinSendTime(JALBERIO.Common.Network.LON.ILONProfile oLONProfile, out LONNetworkCP oLonCPMinSendTime)
        {
            JALBERIO.Common.Network.LON.ILONNetworkCP oLonCP;
            bool bMustCreate = new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).MustCreateLonCPMinSendTime(out oLonCP);
            oLonCPMinSendTime = (LONNetworkCP)oLonCP;
            return bMustCreate;
        }

        /// <summary>
        /// Same cast rule as above, but the result must be a LONNetworkTuningCP.
        /// </summary>
        public static LONNetworkTuningCP GetCovFromName(JALBERIO.Common.Network.LON.ILONProfile oLONProfile, string strName)
        {
            return (LONNetworkTuningCP)new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).GetCovFromName(strName);
        }

        public static LONNetworkItem GetLONNetworkItemFromPointKey(JALBERIO.Common.Network.LON.ILONProfile oLONProfile, string pointKey)
        {
            return (LONNetworkItem)new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).GetLONNetworkItemFromPointKey(pointKey);
        }

        public static string CalculateLONNameUnique(JALBERIO.Common.Network.LON.ILONProfile oLONProfile, JALBERIO.Common.Network.LON.ILONNetworkItem networkItem)
        {
            return new LONProfileHelper(oLONProfile, JALBERIO.Common.UoM.eMeasureSystem.SI).CalculateLONNameUnique(networkItem);
        }

        /// <summary>
        /// Calculate NV SelfDoc field from Profile
        /// </summary>
        /// <param name="oLonNV">oLonNV : expand from ILONNetworkNV</param>
        /// <param name="oLONProfile">oLONProfile : from LONProfile</param>
        /// <returns></returns>
        public static string CalculateNVSelfDoc(JALBERIO.Common.Network.LON.ILONNetworkNV oLonNV, JALBERIO.Common.Network.LON.ILONProfile oLONProfile)
        {
            // An NV without a functional block gets an empty self documentation, and the
            // FunctionalBlocks lookup is skipped; oLonNV itself must not be null.
            if (oLonNV.FunctionalBlock == null) { return ""; }

            int intFBPos = oLONProfile.FunctionalBlocks.GetFunctionalBlockIndex(oLonNV.FunctionalBlock.Key);

            // For functional block position 2 and MemberIndex 5 the result is "@2|5", which
            // GetFunctBlockPosFromSelfDoc and GetMemberIndexFromSelfDoc read back as 2 and 5.
            return "@" + intFBPos.ToString() + "|" + oLonNV.MemberIndex.ToString();
        }

        public static bool HasMemberIndex(JALBERIO.Common.Network.LON.ILONNetworkItem oILonItem)
        {
            JALBERIO.Common.Network.LON.ILONNetworkNV oILONNV = oILonItem as JALBERIO.Common.Network.LON.ILONNetworkNV;
            // True only for NVs that are not system variables; CPs and null give false because the
            // as-cast yields null.
            return oILONNV != null && !oILONNV.IsSystemVariable;
        }

        /// <summary>
        /// Return Functional Block Position from SelfDoc field
        /// Note: this function also support "<@123>#" and "<@125>;7"
        /// Return -1 if not found
        /// </summary>
        /// <param name="strSelfDoc"></param>
        /// <returns></returns>
        public static int GetFunctBlockPosFromSelfDoc(string strSelfDoc)
        {
            // Reads the number between the leading '@' and the first '|' (or '#' when there is no
            // '|'), ignoring anything from ';' on. strSelfDoc must not be null, because IndexOf
            // runs before the try block.
            string strFBPos = null;
            int intFBPos = -1;

            //sepchPos is function block and MemberIndex separator
            int sepchPos = strSelfDoc.IndexOf('|');
            //sepchPos_2 is for shared variables
            int sepchPos_2 = strSelfDoc.IndexOf('#');

            //endPos is separator between current SelfDoc part and Alias name
            int endPos = strSelfDoc.IndexOf(';');
            //Use remaind SelfDoc only
            if (endPos != -1)
            {
                // The separator positions were taken from the full string, so a '|' or '#' that
                // appears only after ';' passes the format check but points past the truncated
                // text; Substring then throws and the catch returns -1.
                strSelfDoc = strSelfDoc.Substring(0, endPos);
            }

            //Check SelfDoc format
            if (strSelfDoc.IndexOf('@') != 0 || (sepchPos == -1 && sepchPos_2 == -1))
            {
                // Requires '@' at position 0 and at least one '|' or '#' in the original string;
                // otherwise -1 is returned without parsing.
                return intFBPos;
            }

            try
            {
                //Retrieve Functional Block Number
                if (sepchPos != -1)
                {
                    // '|' takes priority over '#'. Example: "@3|7;alias" is cut to "@3|7",
                    // sepchPos is 2, Substring(1, 1) is "3", and the result is 3.
                    strFBPos = strSelfDoc.Substring(1, sepchPos - 1);
                }
                else if (sepchPos_2 != -1)
                {
                    strFBPos = strSelfDoc.Substring(1, sepchPos_2 - 1);
                }
                // An empty block part such as "@|5", or non-digit text, makes int.Parse throw; the
                // catch turns every such failure into -1.
                intFBPos = int.Parse(strFBPos);
            }
            catch
            {
                intFBPos = -1;
            }

            return intFBPos;
        }

        /// <summary>
        /// Return MemberIndex from SelfDoc field
        /// Note: this function also support "<@123>#" and "<@125>;7"
        /// Return -1 if not found
        /// </summary>
        /// <param name="strSelfDoc"></param>
        /// <returns></returns>
        public static int GetMemberIndexFromSelfDoc(string strSelfDoc)
        {
            // Reads the text after the first '|' (or '#' when there is no '|') up to any ';',
            // under the same format check and null rule as GetFunctBlockPosFromSelfDoc.
            string strMemberIndex = null;
            int intMemberIndex = -1;

            //sepchPos is function block and MemberIndex separator
            int sepchPos = strSelfDoc.IndexOf('|');
            //sepchPos_2 is for shared variables
            int sepchPos_2 = strSelfDoc.IndexOf('#');

            //endPos is separator between current SelfDoc part and Alias name
            int endPos = strSelfDoc.IndexOf(';');
            //Use remaind SelfDoc only
            if (endPos != -1)
            {
                strSelfDoc = strSelfDoc.Substring(0, endPos);
            }

            //Check SelfDoc format
            if (strSelfDoc.IndexOf('@') != 0 || (sepchPos == -1 && sepchPos_2 == -1))
            {
                return intMemberIndex;
            }

            try
            {
                //Retrieve Member Index
                if (sepchPos != -1)
                {
                    // Takes everything after the separator to the end of the truncated text, so
                    // "@3|7;alias" gives "7" and returns 7, while "@3|7x" fails to parse and
                    // returns -1.
                    strMemberIndex = strSelfDoc.Substring(sepchPos + 1);
                }
                else if (sepchPos_2 != -1)
                {
                    strMemberIndex = strSelfDoc.Substring(sepchPos_2 + 1);
                }
                intMemberIndex = int.Parse(strMemberIndex);
            }
            catch
            {
                intMemberIndex = -1;
            }

            return intMemberIndex;
        }

        /// <param name="item"></param>
        public static void ParseSelfDocumentation(JALBERIO.Common.Network.LON.ILONNetworkCP item)
        {
            // Fills Applicability, Select, Scope, ResourceIndex and optionally Min and Max from
            // the comma-separated self documentation; the remaining fields are not read.
            string selfDoc = item.SelfDocumentation;

            //SelfDoc may be empty for some 3rd Party CP's so ignore attempt to parse if it is.
            if (!String.IsNullOrEmpty(selfDoc))
            {
                // Example: "1,0,6,17,a,b,10:90" sets Applicability from 1, Select to "0", Scope
                // from 6, ResourceIndex to 17, Min to 10 and Max to 90. Fewer than four fields
                // throws IndexOutOfRangeException, and non-numeric text throws FormatException.
                // Neither is caught, and properties already assigned stay changed.
                string[] arrParsedSelfDoc = selfDoc.Split(CP_SELFDOC_SEPARATOR);

                //Parse only what we need.   Ignoring Engineering details like Scale, Offset, Precision, Cal_Type and Description
                item.Applicability = (JALBERIO.Common.Network.LON.eLONApplicability)Convert.ToUInt32(arrParsedSelfDoc[0]);
                item.Select = arrParsedSelfDoc[1];
                // Only the first character of field 2 is converted, so "6xyz" yields 6; an empty
                // field 2 makes Substring throw.
                item.Scope = (JALBERIO.Common.Network.LON.eLONScopeCP)Convert.ToUInt32(arrParsedSelfDoc[2].Substring(0, 1));
                item.ResourceIndex = Convert.ToInt32(arrParsedSelfDoc[3]);

                //Retrieve Range Low and High if available.   
                //Range info is the 7th element in the array and is delimited by colons.
                if (arrParsedSelfDoc.Length > 6)
                {
                    // A range field without ':' sets Min and then throws IndexOutOfRangeException
                    // on arrRange[1].
                    string[] arrRange = arrParsedSelfDoc[6].Split(':');
                    item.Min = Convert.ToInt32(arrRange[0]);
                    item.Max = Convert.ToInt32(arrRange[1]);
                }
            }
        }


        /// <param name="item"></param>
        public static void ParseSelfDocumentation(JALBERIO.Common.Network.LON.ILONNetworkNV item)
        {
            string selfDoc = item.SelfDocumentation;
            // A null or empty self documentation, or one containing neither separator character,
            // leaves the item unchanged.
            if (!String.IsNullOrEmpty(selfDoc))
            {
                //Shared variables included '#' and '|' as separators between MI and functional block
                //Parse shared nvs
                if (selfDoc.IndexOf(Convert.ToChar(JALBERIO.Common.Network.LON.eSelfDocumentationSeparator.Manufacturer)) != -1 ||
                    selfDoc.IndexOf(Convert.ToChar(JALBERIO.Common.Network.LON.eSelfDocumentationSeparator.ProfileDefined)) != -1)
                {
                    string[] arrParsedSelfDoc;
                    // If both separators are present, Shared wins. MemberIndex is read from the
                    // second split part, so "@1#4" gives 4. A trailing ";alias" is
                    // ignored.
                    if (selfDoc.IndexOf(Convert.ToChar(JALBERIO.Common.Network.LON.eSelfDocumentationSeparator.Manufacturer)) != -1)
                    {
                        // The Manufacturer separator is tested first, so it is the one used when
                        // both characters are present.
                        arrParsedSelfDoc = selfDoc.Split(Convert.ToChar(JALBERIO.Common.Network.LON.eSelfDocumentationSeparator.Manufacturer));
                        item.SelfDocumentationSeparator = JALBERIO.Common.Network.LON.eSelfDocumentationSeparator.Manufacturer;
                    }
                    else
                    {
                        arrParsedSelfDoc = selfDoc.Split(Convert.ToChar(JALBERIO.Common.Network.LON.eSelfDocumentationSeparator.ProfileDefined));
                        item.SelfDocumentationSeparator = JALBERIO.Common.Network.LON.eSelfDocumentationSeparator.ProfileDefined;
                    }

                    // Uses the text between the first and second separator, cut at ';'.
                    // SelfDocumentationSeparator is already set, so if this part is empty or not
                    // numeric, Convert.ToInt32 throws FormatException with the separator updated
                    // but MemberIndex unchanged.
                    item.MemberIndex = Convert.ToInt32(arrParsedSelfDoc[1].Split(';')[0]);
                }
            }
        }


        /// <param name="iLonProf"></param>
        /// <param name="iAppProf"></param>
        /// <returns></returns>
        public static XmlElement DeConvert(JALBERIO.Common.Network.LON.ILONProfile iLonProf, JALBERIO.Common.Network.INetworkProfile iAppProf)
        {
            // p is created by xmlDoc but never appended to it; callers receive a detached element
            // whose OwnerDocument is xmlDoc, which XifBuilder uses to add nodes.
            XmlDocument xmlDoc = new XmlDocument();
            XmlElement p = xmlDoc.CreateElement("Profile");

            XmlUtility.AddNode(xmlDoc, p, "ProgramID", iLonProf.ProgramID.ToString());
            XmlUtility.AddNode(xmlDoc, p, "SDString", iLonProf.DeviceSelfDoc);
            XmlUtility.AddNode(xmlDoc, p, "UserCPFile", iLonProf.CPUserFile);
            // FileTypeIIVersion is always "1.0"; the other three header values come from the
            // profile.
            XmlUtility.AddNode(xmlDoc, p, "FileTypeIIVersion", "1.0");

            #region Network Variables (NVs)
            // The NVs element is written only when the profile has NVs, so callers must handle its
            // absence.
            if (iLonProf.NVItems.Count > 0)
            {  //sorting the profile NV(s) first.
                // SortedList orders items by ascending LONIndex, and Add throws ArgumentException
                // when two NVs share a LONIndex.
                SortedList<int, JALBERIO.Common.Network.LON.ILONNetworkNV> nvs = new SortedList<int, JALBERIO.Common.Network.LON.ILONNetworkNV>();

                for (int i = 0; i < iLonProf.NVItems.Count; i++)
                {
                    nvs.Add(iLonProf.NVItems[i].LONIndex, iLonProf.NVItems[i]);
                }

                XmlElement nvele = XmlUtility.AddNode(xmlDoc, p, "NVs");

                foreach (KeyValuePair<int, JALBERIO.Common.Network.LON.ILONNetworkNV> pair in nvs)
                {
                    // Each NV element is named after the item's Name, so the name must be a valid
                    // XML element name.
                    XmlElement e = XmlUtility.AddNode(xmlDoc, nvele, pair.Value.Name);

                    // Input and Output are written by name; any other direction falls back to the
                    // enum's ToString.
                    XmlUtility.AddNode(xmlDoc, e, "Direction", pair.Value.Direction == eDirection.Input ? "Input" : pair.Value.Direction == eDirection.Output ? "Output" : pair.Value.Direction.ToString());
                    XmlUtility.AddNode(xmlDoc, e, "SNVTType", pair.Value.Type.NumericID.ToString());
                    XmlUtility.AddNode(xmlDoc, e, "Length", pair.Value.Type.Length.ToString());
                    XmlUtility.AddNode(xmlDoc, e, "SISD", pair.Value.SelfDocumentation);
                    // RawInvalid is the hex form of the type's invalid value, or "" when the type
                    // has none.
                    XmlUtility.AddNode(xmlDoc, e, "RawInvalid", pGetRawInvalid(pair.Value));
                }
            }
            #endregion

            #region Configuration Properties (CPs)
            if (iLonProf.CPItems.Count > 0)
            {  //sorting the original profile item(s) first.
                // Same ordering rule as for NVs: CPs are sorted by LONIndex, and a duplicate
                // LONIndex throws ArgumentException.
                SortedList<int, JALBERIO.Common.Network.LON.ILONNetworkCP> cps = new SortedList<int, JALBERIO.Common.Network.LON.ILONNetworkCP>();

                for (int i = 0; i < iLonProf.CPItems.Count; i++)
                {
                    cps.Add(iLonProf.CPItems[i].LONIndex, iLonProf.CPItems[i]);
                }

                XmlElement cpele = XmlUtility.AddNode(xmlDoc, p, "CPs");

                foreach (KeyValuePair<int, JALBERIO.Common.Network.LON.ILONNetworkCP> pair in cps)
                {
                    XmlElement e = XmlUtility.AddNode(xmlDoc, cpele, pair.Value.Name);

                    XmlUtility.AddNode(xmlDoc, e, "SNVTType", pair.Value.Type.NumericID.ToString());
                    XmlUtility.AddNode(xmlDoc, e, "Length", pair.Value.Type.Length.ToString());
                    XmlUtility.AddNode(xmlDoc, e, "SISD", pair.Value.SelfDocumentation);

                    if (pair.Value.Value != null)
                    {
                        // RawValue is the hex form of the raw bytes of the CP's value; a CP
                        // without a value gets "0".
                        XmlUtility.AddNode(xmlDoc, e, "RawValue", JALBERIO.Utilities.Converters.BaseConverter.ByteToHex(JALBERIO.Common.Items.Converter.ValueToRaw(pair.Value.Type, pair.Value.Value, true)));
                    }
                    else
                    {
                        XmlUtility.AddNode(xmlDoc, e, "RawValue", "0");
                    }

                    // Value holds the readable form built by pGetValue, next to the raw hex.
                    XmlUtility.AddNode(xmlDoc, e, "Value", Utility.pGetValue(pair.Value));
                }
            }
            #endregion

            return p;
        }

        /// <summary>
        /// The item's value as text: struct fields flattened, enums by number, "" without a value.
        /// </summary>
        private static string pGetValue(JALBERIO.Common.Network.LON.ILONNetworkItem item)
        {
            JALBERIO.Common.Types.IValue val = item.Value;
            if (val == null)
            {
                return "";
            }
            if (val is JALBERIO.Common.Types.IStructValue)
            {
                return ToFlatString((JALBERIO.Common.Types.IStructValue)val);
            }
            if (val is JALBERIO.Common.Types.IEnumValue)
            {
                // Enum values are written as their numeric form through ToSingle, not their name.
                return ((JALBERIO.Common.Types.IEnumValue)val).ToSingle().ToString();
            }
            return val.ToString();
        }

        private static string ToFlatString(JALBERIO.Common.Types.IStructValue structVal)
        {
            // Each field is followed by one space and nested structs are flattened recursively.
            // Fields 1, enum 2 and a nested struct (3, 4) give "1 2 3 4  ", ending with two
            // spaces.
            StringBuilder sb = new StringBuilder();
            foreach (JALBERIO.Common.Types.IValue val in structVal.Fields)
            {
                if (val is JALBERIO.Common.Types.IEnumValue)
                {
                    sb.Append(((JALBERIO.Common.Types.IEnumValue)val).ToSingle() + " ");
                }
                else if (val is JALBERIO.Common.Types.IStructValue)
                {
                    sb.Append(ToFlatString(val as JALBERIO.Common.Types.IStructValue) + " ");
                }
                else
                {
                    sb.Append(val + " ");
                }
            }

            return sb.ToString();
        }

        /// <param name="item"></param>
        /// <returns></returns>
        private static string pGetRawInvalid(JALBERIO.Common.Network.LON.ILONNetworkItem item)
        {
            string valString = "";
            JALBERIO.Common.Types.IType type = item.Type;
            // Types without an invalid value yield "", so the RawInvalid element is still written
            // but empty.
            if (type.HasInvalid)
            {
                valString = JALBERIO.Utilities.Converters.BaseConverter.ByteToHex(Converter.ValueToRaw(type, type.Invalid, true));
            }
            return valString;
        }
    }
}
