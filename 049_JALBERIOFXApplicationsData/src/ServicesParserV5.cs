/*
 * Reads the services section of documents up to format 5.x and hands it to the services builder.
 * Parse first registers the device and firmware read from Configuration. It then visits each child
 * of Services_Area, maps the element name to a service type and skips names that map to Unknown.
 * For each known service it sets an optional default message and passes its Parameters to
 * ptParseParameters. That method sets plain values directly and routes parameters that hold
 * Elements through ptParseNestedParameters and ptParseParameterFields, which store values under
 * composite keys built from the parent key, the element index and the field names.
 */
using System.Xml.XPath;

using JALBERIO.Utilities.Generics;

using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Services;


namespace JALBERIO.FX.Applications.Data
{
    public class ServicesParserV5 : ISectionParser
    {
        #region ISectionParser Members
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.Services; }
        }

        public System.Version FromVersion
        {
            get { return new System.Version(0, 0, 0); }
        }

        public System.Version ToVersion
        {
            // This range starts at 0.0.0 and ends at 5.x, just below ServicesParserV6, which
            // begins at 6.0.0.
            get { return new System.Version(5, int.MaxValue, int.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // Without IServicesBuilder the method returns before ServicesBegin is raised.
            IServicesBuilder oServicesBuilder = oUnknownBuilder.QueryInterface<IServicesBuilder>();
            if (oServicesBuilder == null)
                return;

            if (oParseEventHandler != null)
                oParseEventHandler.HandleEvent(eParseEvent.ServicesBegin, 0);

            XPathNavigator xNav = oXPathDocument.CreateNavigator();
            XPathNavigator xConfigNav = xNav.SelectSingleNode("Configuration");
            string strDeviceQualifier = Utility.GetXmlElementValue(xConfigNav, "Device");
            string strFwVersion = Utility.GetXmlElementValue(xConfigNav, "FWVersion");
            // AddServices runs before any default message or parameter is set, and it runs even
            // when Services_Area is absent.
            oServicesBuilder.AddServices(strDeviceQualifier, strFwVersion);

            XPathNavigator oServicesAreaNavigator = xConfigNav.SelectSingleNode("Services_Area");

            if (oServicesAreaNavigator != null)
            {
                // MoveToFirstChild moves this navigator itself, so from here on it points at each
                // service element in turn, not at Services_Area.
                if (oServicesAreaNavigator.MoveToFirstChild())
                {
                    do
                    {
                        eServiceType eServiceType = eServiceType.Unknown;
                        // The element name itself, not an attribute, selects the service type;
                        // children whose names give Unknown are skipped along with their contents.
                        eServiceType = JALBERIO.Common.Items.Converter.GetServiceType(oServicesAreaNavigator.Name);

                        if (eServiceType != eServiceType.Unknown)
                        {
                            string strDefaultMessage = Utility.GetXmlElementValue(oServicesAreaNavigator, "DefaultMessage");
                            // An empty or missing default message leaves the builder untouched.
                            if (!string.IsNullOrEmpty(strDefaultMessage))
                                oServicesBuilder.SetServiceDefaultMessage(eServiceType, strDefaultMessage);

                            XPathNavigator oParametersNavigator = oServicesAreaNavigator.SelectSingleNode("Parameters");
                            if (oParametersNavigator != null)
                            {
                                ptParseParameters(eServiceType, oParametersNavigator, oServicesBuilder);
                            }
                        }
                    } while (oServicesAreaNavigator.MoveToNext());
                }
            }
        }

        /// <summary>
        /// Visits each child of Parameters, one element per parameter. A parameter with an Elements
        /// child is nested: its Value is read as an instance count and reported before its elements
        /// are parsed. Any other parameter is stored only when its Value is non-empty.
        /// </summary>
        protected void ptParseParameters(eServiceType ServiceType, XPathNavigator oNavigatorParameters, IServicesBuilder oServicesBuilder)
        {
            if (oNavigatorParameters.MoveToFirstChild())
            {
                do
                {
                    // The key drops the first character of the element name, so an element named
                    // X007 gives the key 007.
                    string strParameterKey = oNavigatorParameters.Name.Substring(1);
                    string strParameterValue = Utility.GetXmlElementValue(oNavigatorParameters, "Value");

                    XPathNavigator oElementsNavigator = oNavigatorParameters.SelectSingleNode("Elements");

                    if (oElementsNavigator != null)
                    {
                        // Nested Parameters do not have valid values
                        // They hold the number of KVPs of the instances of that element.
                        int nValue = System.Convert.ToInt32(strParameterValue);

                        // The count must be integer text, since Convert.ToInt32 throws on anything
                        // else; it is reported before ptParseNestedParameters stores the instance
                        // fields.
                        oServicesBuilder.UpdateNestedServiceParameterCount(ServiceType, strParameterKey, nValue);

                        ptParseNestedParameters(ServiceType, oElementsNavigator, strParameterKey, oServicesBuilder);
                    }
                    else if (!string.IsNullOrEmpty(strParameterValue))
                    {
                        // We don't process Parameter with no values.

                        oServicesBuilder.SetServiceParameterValue(ServiceType, strParameterKey, strParameterValue);
                    }

                } while (oNavigatorParameters.MoveToNext());
            }
        }

        /// <summary>
        /// Gives each Element under Elements an ID made from the parent key and the element's
        /// position, then parses that element's Fields under the ID.
        /// </summary>
        private void ptParseNestedParameters(eServiceType ServiceType, XPathNavigator oNavigatorElements, string strParentParameterID, IServicesBuilder oServicesBuilder)
        {
            // The ID of a instance of a parameter inside a element is ID\iii
            // Example:
            //    <key>007\iii</key> (This is an element ID)
            //    
            // The ID for the parameter:
            //    007\{0}  -> { 0 is the index of the element }
            //    The ID of the first item is => "007\{0}"
            //    
            // The ID for the fields inside the parameter:
            //    007\{0}\7  ( { 0 is for current index } \7 is for field index )

            string strNestedParameterFormat = "{0}\\{{{1}}}";

            XPathNodeIterator oElementIterator = oNavigatorElements.Select("Element");
            // Incremented for every Element, including ones without Fields, so IDs stay
            // positional: if the second of three elements has no Fields, the third is still
            // numbered {2}.
            int nIndex = 0;

            while (oElementIterator.MoveNext())
            {
                XPathNavigator oFileldNavigator = oElementIterator.Current.SelectSingleNode("Fields");

                if (oFileldNavigator != null)
                {
                    // With parent 007 and index 0 the format gives 007\{0}; the doubled braces in
                    // the format string emit literal braces around the index.
                    string strNestedParameterID = string.Format(strNestedParameterFormat, strParentParameterID, nIndex);

                    ptParseParameterFields(ServiceType, oFileldNavigator, strNestedParameterID, oServicesBuilder);
                }
                ++nIndex;
            }
        }

        /// <summary>
        /// Recursively stores each field under its full path. A field with its own Fields child is
        /// a nested struct and recurses with the longer ID. Any other field stores its Value, and
        /// unlike top-level parameters an empty value is stored too.
        /// </summary>
        private void ptParseParameterFields(eServiceType ServiceType, XPathNavigator oNavigatorFields, string strParentParameterID, IServicesBuilder oServicesBuilder)
        {
            if (oNavigatorFields.MoveToFirstChild())
            {
                do
                {
                    // As with parameters, the first character of the element name is dropped, so
                    // field F7 under 007\{0} gets the full key 007\{0}\7.
                    string strFieldKey = oNavigatorFields.Name.Substring(1);
                    string strFullFieldKey = strParentParameterID + "\\" + strFieldKey;

                    // Pre-conditions:
                    //              oNavigatorFields should have already move to the item <Fildx> 
                    XPathNavigator oNavigatorOfDirectSubFields = oNavigatorFields.SelectSingleNode("Fields");

                    if (oNavigatorOfDirectSubFields != null)
                    {
                        //If Nested Struct is a field in this struct
                        ptParseParameterFields(ServiceType, oNavigatorOfDirectSubFields, strFullFieldKey, oServicesBuilder);
                    }
                    else
                    {
                        //This means we are looking at a Set of Key/Values
                        //Key0 - Value0
                        //Key1 - Value1
                        //.....
                        //The following are incorrect:
                        //    Key0 - <empty>
                        //    <empty> - Value0
                        //    <empty> - <emtpy>
                        string strFieldValue = Utility.GetXmlElementValue(oNavigatorFields, "Value");
                        oServicesBuilder.SetServiceParameterValue(ServiceType, strFullFieldKey, strFieldValue);
                    }
                } while (oNavigatorFields.MoveToNext());
            }
        }
        #endregion
    }
}
