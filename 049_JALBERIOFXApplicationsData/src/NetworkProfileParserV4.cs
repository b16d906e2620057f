/*
 * Reads the ApPoint entries under Configuration/ApplicationProfile and turns each one into a
 * network item on the network profile builder, which it gets from the generic builder. Parse walks
 * the points in document order and opens a single profile when it reaches the first point. For
 * each point it resolves the type, an optional constant value, and optional location, export index
 * and type overrides from ExtendedInfo. ptBuildTypeOverrideDictionary and
 * ptBuildStructTypeOverrideDictionary call each other, so nested struct overrides recurse into one
 * flat dictionary keyed by dotted paths.
 */
using System.Xml.XPath;

using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Drawing;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Applications.Data
{
    public class NetworkProfileParserV4 : ISectionParser
    {
        #region ISectionParser Members
        /// <summary>
        /// Names the document section this parser handles; FromVersion and ToVersion below narrow
        /// it to format 4.0.0 and later.
        /// </summary>
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.NetworkProfile; }
        }

        public System.Version FromVersion
        {
            get { return new System.Version(4, 0, 0); }
        }

        public System.Version ToVersion
        {
            // Every component is int.MaxValue, the largest value Version can hold, so the range
            // has no practical upper end.
            get { return new System.Version(int.MaxValue, int.MaxValue, int.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // If the builder does not expose INetworkProfileBuilder, the method returns before
            // raising NetworkProfilesBegin and adds nothing.
            INetworkProfileBuilder oNetworkProfileBuilder = oUnknownBuilder.QueryInterface<INetworkProfileBuilder>();

            if (oNetworkProfileBuilder == null)
                return;

            if (oParseEventHandler != null)
                oParseEventHandler.HandleEvent(eParseEvent.NetworkProfilesBegin, 0);

            // Makes AddNetworkProfile run exactly once, and only if at least one ApPoint exists; a
            // document with none adds no profile at all.
            bool bIsFirstNetworkPoint = true;
            XPathNavigator oXPathNavigator = oXPathDocument.CreateNavigator();            
            XPathNodeIterator oXPathNodeIterator = oXPathNavigator.Select("Configuration/ApplicationProfile/ApPoint");

            while (oXPathNodeIterator.MoveNext())
            {
                if (bIsFirstNetworkPoint)
                {
                    oNetworkProfileBuilder.AddNetworkProfile();
                    bIsFirstNetworkPoint = false;
                }

                GraphicPoint oGraphicPoint = null;
                System.Collections.Generic.Dictionary<string, IType> dictTypeOverrides = null;
                IValue oValue = null;

                // Stays -1 when the point has no ExtendedInfo, and the graphic point and override
                // dictionary then stay null.
                short ni_nExportIndex = -1;
                string strKey = oXPathNodeIterator.Current.GetAttribute("Key", "");
                string strDisplayName = oXPathNodeIterator.Current.GetAttribute("Name", "");

                // Only the exact, case-sensitive text "In" gives Input; a missing attribute or any
                // other text, such as "in", gives Output.
                eDirection eItemDirection = (oXPathNodeIterator.Current.GetAttribute("Direction", "") == "In")
                    ? eDirection.Input
                    : eDirection.Output;

                bool bItemIsPermanent = (oXPathNodeIterator.Current.GetAttribute("Permanent", "") == "1");

                string strTypexml = oXPathNodeIterator.Current.GetAttribute("Type", "");                
                // The type is built before the value is read, because a permanent point's value is
                // created by this type from its text.
                IType oType = TypeBuilder.GetInstance().Build(strTypexml);

                // Only permanent points get a value; a permanent point with an empty Value is
                // still added, with a null value.
                if (bItemIsPermanent)
                {
                    string strValue = oXPathNodeIterator.Current.GetAttribute("Value", "");
                    if (!string.IsNullOrEmpty(strValue))
                        oValue = oType.CreateValue(strValue);
                }

                XPathNavigator oExtendedInfoNavigator = oXPathNodeIterator.Current.SelectSingleNode("ExtendedInfo");

                if (oExtendedInfoNavigator != null)
                {
                    string strLocation = oExtendedInfoNavigator.GetAttribute("Location", "");
                    oGraphicPoint = GraphicPoint.Parse(strLocation);

                    string strExportIndex = oExtendedInfoNavigator.GetAttribute("ExportIndex", "");
                    // When ExtendedInfo is present, ExportIndex must parse as a 16-bit integer
                    // (-32768 to 32767); Int16.Parse throws otherwise and ends the whole parse.
                    ni_nExportIndex = System.Int16.Parse(strExportIndex);

                    XPathNavigator oTypeOverrideNavigator = oExtendedInfoNavigator.SelectSingleNode("TypeOverride");

                    if (oTypeOverrideNavigator != null)
                    {
                        dictTypeOverrides = new System.Collections.Generic.Dictionary<string, IType>();
                        // The point's own Key is the root key passed in; for a struct override
                        // only Key.Field entries are added, never the root key itself.
                        ptBuildTypeOverrideDictionary(strKey, oTypeOverrideNavigator.GetAttribute("Type", ""), oTypeOverrideNavigator, dictTypeOverrides);
                    }
                }

                oNetworkProfileBuilder.AddNetworkItem(strKey, strDisplayName, oType, dictTypeOverrides, eItemDirection, bItemIsPermanent, oValue, ni_nExportIndex, oGraphicPoint);
            }
        }
        #endregion

        /// <summary>
        /// Adds to oDictTypeOverrides the override type for strKey, chosen by strOverrideType:
        /// "Enum" builds an enum from the State children, "Struct" recurses over the Fields child,
        /// and any other text goes to TypeBuilder.Build as a type string. Dictionary.Add throws on
        /// a key that is already present, so two entries that resolve to the same key stop the
        /// parse.
        /// </summary>
        protected void ptBuildTypeOverrideDictionary(string strKey,
                                                     string strOverrideType,
                                                     XPathNavigator oParentNavigator,
                                                     System.Collections.Generic.Dictionary<string, IType> oDictTypeOverrides)
        {
            XPathNodeIterator oStatesIterator = null;

            switch (strOverrideType)
            {
                case "Enum":
                    {
                        System.Collections.Generic.List<INameValueCouple<int, string>> oEnumStates = new System.Collections.Generic.List<INameValueCouple<int, string>>();

                        // Each State becomes a name and Int32 pair in document order; for example,
                        // states A=1 and B=2 give a two-entry enum added under strKey.
                        for (oStatesIterator = oParentNavigator.Select("States/State"); oStatesIterator.MoveNext(); )
                        {
                            // XML: <State Name = "AAA" Value = "1" />
                            string strName = oStatesIterator.Current.GetAttribute("Name", "");
                            string strValue = oStatesIterator.Current.GetAttribute("Value", "");

                            oEnumStates.Add(new NameValueCouple<int, string>(strName, System.Int32.Parse(strValue)));
                        }

                        oDictTypeOverrides.Add(strKey, TypeBuilder.GetInstance().BuildEnumType(oEnumStates));                        
                        break;
                    }

                case "Struct":
                    {
                        ptBuildStructTypeOverrideDictionary(strKey, oParentNavigator.SelectSingleNode("Fields"), oDictTypeOverrides);
                        break;
                    }
                default:
                    {
                        oDictTypeOverrides.Add(strKey, TypeBuilder.GetInstance().Build(strOverrideType));
                        break;
                    }
            }
        }

        /// <summary>
        /// Walks each Field under oNavigatorFields, appends a dot and the field name to the parent
        /// key, and hands the field's Type back to ptBuildTypeOverrideDictionary with the field
        /// node as the new parent. An Enum field therefore reads its States from its own node, and
        /// a Struct field recurses. Example: point key P with a Struct field Min that holds a plain
        /// field X yields the single key P.Min.X.
        /// </summary>
        protected void ptBuildStructTypeOverrideDictionary(string strParentKey, 
                                                           XPathNavigator oNavigatorFields,
                                                           System.Collections.Generic.Dictionary<string, IType> oDictTypeOverrides)
        {
            //<Fields>
            //    <Field Name="xxx" Value="yyy" Type="zzz" />
            //    .... ( and so on )
            //</Fields>

            XPathNodeIterator oFieldsIterator = oNavigatorFields.Select("Field");

            while (oFieldsIterator.MoveNext())
            {
                string strFieldKey = oFieldsIterator.Current.GetAttribute("Name", "");
                string strKey = strParentKey + "." + strFieldKey;

                string strFieldOverrideType = oFieldsIterator.Current.GetAttribute("Type", "");

                ptBuildTypeOverrideDictionary(strKey, strFieldOverrideType, oFieldsIterator.Current, oDictTypeOverrides);
            }
        }
    }
}
