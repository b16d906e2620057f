/*
 * Builds BACnet object instances, fills every property from per-type XML resources embedded in the
 * assembly, and looks up localized unit names. Generate creates the object. _InitializeObject then
 * picks and loads the XML through _GetResourceName and _GetResource, stores its root in _rootNode,
 * and hands each property to _SetProperty. _SetProperty reads plain members itself and passes
 * multi-member qualifier groups to _GetQualifiers. Both readers share the XPath scheme
 * o:Type/o:Property/p:Member, with /q:Qualifier below a group, and the same text-to-type
 * conversion. The unit lookup uses a separate document that the constructor loads once.
 */
using System;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.XPath;

namespace JALBERIO.BACnet.Core
{
    public class CoreGenerator
    {
        /// <summary>
        /// Loaded once in the constructor and only read afterwards, by GetLocString.
        /// </summary>
        XmlDocument _uomDoc;

        /// <summary>
        /// Root of the document loaded by the latest _InitializeObject call. _SetProperty and
        /// _GetQualifiers read it, so it must be set before they run, and each Generate call
        /// replaces it.
        /// </summary>
        XmlNode _rootNode;

        /// <summary>
        /// Prefixed to every name from _GetResourceName. Resource names are matched as whole
        /// strings, so this prefix has to match the names the XML files are embedded under.
        /// </summary>
        private const string _xmlPath = @"../../XMLs/";

        private const string _xmlAI = @"AnalogInputValues.xml";
        private const string _xmlAO = @"AnalogOutputValues.xml";
        private const string _xmlAV = @"AnalogValueValues.xml";

        private const string _xmlBI = @"BinaryInputValues.xml";
        private const string _xmlBO = @"BinaryOutputValues.xml";
        private const string _xmlBV = @"BinaryValueValues.xml";

        private const string _xmlCal = @"CalendarValues.xml";

        private const string _xmlDev = @"DeviceValues.xml";

        private const string _xmlEE = @"EventEnrollmentValues.xml";

        private const string _xmlFile = @"FileValues.xml";

        private const string _xmlMSV = @"MultistateValueValues.xml";

        private const string _xmlNC = @"NotificationClassValues.xml";

        private const string _xmlSched = @"ScheduleValues.xml";

        private const string _xmlUoM = @"BACnetUoMLocalization.xml";

        /// <summary>
        /// Default constructor.
        /// Loads BACnetUoMLocalization.xml for unit of measure string support
        /// </summary>
        public CoreGenerator()
        {
            _uomDoc = new XmlDocument();
            // Any exception from reading or parsing the resource propagates out of the
            // constructor.
            _uomDoc.Load(_GetResource(@"../../XMLs/BACnetUoMLocalization.xml"));
        }

        /// <summary>
        /// Generates Class that represents the Core Objects defined within BACnet, such as AnalogInput.
        /// </summary>
        /// <param name="objectType"></param>
        /// <returns></returns>
        public BACnetObject Generate(Type objectType)
        {
            // CreateInstance needs a public parameterless constructor, and the cast throws
            // InvalidCastException when objectType does not derive from BACnetObject.
            BACnetObject obj =
                            (BACnetObject)Activator.CreateInstance(objectType);

            // Fills every public property, including those inherited from ProfileObject and
            // BACnetObject, from the type's XML.
            _InitializeObject(obj);

            return obj;
        }

        /// <summary>
        /// Gets localized string based on the enum sent in.
        /// </summary>
        /// <param name="eUnit"></param>
        /// <returns></returns>
        public string GetLocString(eBACnetEngineeringUnits eUnit)
        {
            // This local hides the _rootNode field, so the unit lookup leaves the
            // object-initialization state untouched.
            XmlNode _rootNode = _uomDoc.DocumentElement;

            // Matches by the enum's integer value, not its name: a unit whose value is 5 queries
            // UoM[ID='5'] under any LocDB/BACnetEngineeringUnits element.
            string xpathQuery = @"//LocDB/BACnetEngineeringUnits/UoM[ID='" + (int)eUnit + @"']";

            string loc_str = string.Empty;

            // The text comes from the second child of the matched UoM. No match, which gives a
            // null node, or fewer than two children lands in the catch, and the catch rethrows as
            // an XPathException naming the unit.
            try
            { loc_str = _rootNode.SelectSingleNode(xpathQuery).ChildNodes[1].InnerText; }
            catch { throw new XPathException(eUnit.ToString() + " Localization string not found"); }

            return loc_str;
        }

        /// <summary>
        /// Gets the embedded resource based on the resource name.
        /// </summary>
        /// <param name="resourceName"></param>
        /// <returns></returns>
        private Stream _GetResource(string resourceName)
        {
            string projectname = Assembly.GetExecutingAssembly().GetName().Name.ToString();

            projectname = projectname.Replace(' ', '_');

            // GetManifestResourceStream returns null when no resource has exactly this name, and
            // that null is passed on to the caller's Load.
            Stream myStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName);

            return myStream;
        }

        /// <summary>
        /// Gets the name of the resource based on the object sent in.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        private string _GetResourceName(object obj)
        {
            string xmlName = string.Empty;

            // GetType().ToString() gives the full name, so JALBERIO.BACnet.Core.AnalogInput is
            // reduced to its last segment and lower-cased to analoginput for the case labels.
            string[] strArr = obj.GetType().ToString().Split(new char[] { '.' });
            string objName = strArr[strArr.Length - 1].ToLower();

            // Short labels such as ai or msv match only classes actually named that way. A name
            // with no label leaves xmlName empty, and just the folder prefix is returned.
            switch (objName)
            {
                case "device":
                case "dev":
                    xmlName = _xmlDev;
                    break;
                case "analoginput":
                case "ai":
                    xmlName = _xmlAI;
                    break;
                case "analogoutput":
                case "ao":
                    xmlName = _xmlAO;
                    break;
                case "analogvalue":
                case "av":
                    xmlName = _xmlAV;
                    break;
                case "binaryinput":
                case "bi":
                    xmlName = _xmlBI;
                    break;
                case "binaryoutput":
                case "bo":
                    xmlName = _xmlBO;
                    break;
                case "binaryvalue":
                case "bv":
                    xmlName = _xmlBV;
                    break;
                case "multistatevalue":
                case "msv":
                case "mv":
                    xmlName = _xmlMSV;
                    break;
                case "file":
                    xmlName = _xmlFile;
                    break;
                case "notificationclass":
                case "nc":
                    xmlName = _xmlNC;
                    break;
                case "eventenrollment":
                case "ee":
                    xmlName = _xmlEE;
                    break;
                case "calendar":
                    xmlName = _xmlCal;
                    break;
                case "schedule":
                    xmlName = _xmlSched;
                    break;
            }

            // For an AnalogInput this yields ../../XMLs/AnalogInputValues.xml.
            return _xmlPath + xmlName;
        }

        /// <summary>
        /// Initialize the class, which inuitlizes the BACnet defined object.
        /// </summary>
        /// <param name="obj"></param>
        private void _InitializeObject(object obj)
        {
            XmlDocument doc = new XmlDocument();

            string xmlDoc = _GetResourceName(obj);

            doc.Load(_GetResource(xmlDoc));

            // The queries below use the o, p and q prefixes, so those prefixes must be registered
            // before the first SelectSingleNode.
            XmlNamespaceManager nsmgr = new XmlNamespaceManager(doc.NameTable);

            nsmgr.AddNamespace("o", @"http://Demiurgo/Idea/Objects");
            nsmgr.AddNamespace("p", @"http://Demiurgo/Idea/Properties");
            nsmgr.AddNamespace("q", @"http://Demiurgo/Idea/Qualifiers");
            nsmgr.AddNamespace("dt", @"http://Demiurgo/Idea/DataTypes");
            nsmgr.AddNamespace("e", @"http://Demiurgo/Idea/Enums");

            // Kept in a field rather than passed along, because both _SetProperty and
            // _GetQualifiers query it.
            _rootNode = doc.DocumentElement;

            PropertyInfo[] allProperties = obj.GetType().GetProperties();

            foreach (PropertyInfo prop_info in allProperties)
            {
                // Each property value is a new instance of its declared type, so every property
                // type needs a public parameterless constructor.
                object instance = Activator.CreateInstance(prop_info.PropertyType);
                instance = _SetProperty(nsmgr, instance, prop_info, string.Empty);
                prop_info.SetValue(obj, instance, null);
            }
        }

        /// <summary>
        /// Sets the property values of the class to the values in the corresponding XML file.
        /// </summary>
        /// <param name="nsmgr"></param>
        /// <param name="target"></param>
        /// <param name="propInfo"></param>
        /// <param name="xpathBaseQuery"></param>
        /// <returns></returns>
        private object _SetProperty(XmlNamespaceManager nsmgr, object target, PropertyInfo propInfo,
                                    string xpathBaseQuery)
        {
            object obj = null;

            // ReflectedType is the type the PropertyInfo was taken from, which is the concrete
            // object's type. An inherited property such as PresentValue on AnalogInput is
            // therefore looked up under o:AnalogInput, not o:ProfileObject.
            string objectName = propInfo.ReflectedType.Name;
            string propertyName = propInfo.Name;

            // Top-level calls pass an empty base, giving o:AnalogInput/o:Units/ for the Units
            // property of an AnalogInput.
            if (xpathBaseQuery == string.Empty)
            { xpathBaseQuery = @"o:" + objectName + @"/o:" + propertyName + '/'; }
            else
            { xpathBaseQuery += propInfo.Name; }

            PropertyInfo[] allProperties = propInfo.PropertyType.GetProperties();

            foreach (PropertyInfo prop_info in allProperties)
            {
                // Members are split by how many public properties their own type has. A string has
                // only Chars and Length, and Boolean, Int32 and enums have none, so all of them
                // stay at or under 2 and are read directly; a type with three or more is treated
                // as a qualifier group.
                int propertyCount = prop_info.PropertyType.GetProperties().Length;

                if (propertyCount > 2)
                {
                    // Qualifer property.
                    object qualifiers = _GetQualifiers(nsmgr, prop_info, xpathBaseQuery);
                    // The group object comes fresh from _GetQualifiers and replaces whatever the
                    // member of target held.
                    prop_info.SetValue(target, qualifiers, null);
                }
                else
                {
                    // Base property.
                    string xpQuery = xpathBaseQuery + @"p:" + prop_info.Name;

                    // The query appends p: and the member name to the base path. SelectSingleNode
                    // returns null when the element is absent, so a missing element throws
                    // NullReferenceException here.
                    obj = _rootNode.SelectSingleNode(xpQuery, nsmgr).InnerText;

                    // The switch keys on the lower-cased last segment of the member's full type
                    // name, so System.Int32 becomes int32. Types not listed, strings included,
                    // keep the raw inner text.
                    string[] typeArr = prop_info.PropertyType.ToString().ToLower().Split(new char[] { '.' });
                    string typeString = typeArr[typeArr.Length - 1];

                    switch (typeString)
                    {
                        // Double quotes around enum names are trimmed before Enum.Parse, which
                        // throws on an unknown name. BACnetTypes is parsed without trimming.
                        case "bacnetconformancecode":
                            obj = obj.ToString().Trim(new char[] { '"' });
                            obj = Enum.Parse(typeof(BACnetConformanceCode), obj.ToString());
                            break;

                        case "bacnetpropertyuitype":
                            obj = obj.ToString().Trim(new char[] { '"' });
                            obj = Enum.Parse(typeof(BACnetPropertyUIType), obj.ToString());
                            break;

                        case "bacnetpropertyreferencetype":
                            obj = obj.ToString().Trim(new char[] { '"' }); ;
                            obj = Enum.Parse(typeof(BACnetPropertyReferenceType), obj.ToString());
                            break;

                        case "bacnettypes":
                            obj = Enum.Parse(typeof(BACnetTypes), obj.ToString());
                            break;

                        // Convert.ToBoolean accepts only true or false, in any case and with
                        // surrounding whitespace, and throws FormatException on text such as 1,
                        // unlike TypesUtility.GetValue.
                        case "boolean":
                            obj = Convert.ToBoolean(obj);
                            break;

                        case "int32":
                            obj = Convert.ToInt32(obj);
                            break;
                    }

                    // SetValue needs obj to fit the member's type, so a new non-string member type
                    // needs its own case here and in _GetQualifiers.
                    prop_info.SetValue(target, obj, null);
                }
            }

            return target;
        }

        /// <summary>
        /// Gets the qualifiers of a property.
        /// </summary>
        /// <param name="nsmgr"></param>
        /// <param name="propInfo"></param>
        /// <param name="query"></param>
        /// <returns></returns>
        private object _GetQualifiers(XmlNamespaceManager nsmgr, PropertyInfo propInfo, string query)
        {
            // Extends the base path with p: and the group's name, for example
            // o:AnalogInput/o:Units/p: followed by the group name. Each qualifier is then read
            // from /q: plus its own name below that.
            query = query + @"p:" + propInfo.Name;

            // The qualifier group type also needs a public parameterless constructor.
            object target = Activator.CreateInstance(propInfo.PropertyType);

            PropertyInfo[] allProperties = propInfo.PropertyType.GetProperties();
            foreach (PropertyInfo prop_info in allProperties)
            {
                // Every public property of the group needs its own q: element; a missing one gives
                // a null node, and the InnerText call throws.
                object val = _rootNode.SelectSingleNode(query + @"/q:" + prop_info.Name, nsmgr).InnerText;

                string[] typeArr = prop_info.PropertyType.ToString().ToLower().Split(new char[] { '.' });
                string typeString = typeArr[typeArr.Length - 1];

                // Uses the same conversions as _SetProperty, so a change to one switch usually
                // belongs in the other.
                switch (typeString)
                {
                    case "bacnetconformancecode":
                        val = val.ToString().Trim(new char[] { '"' });
                        val = Enum.Parse(typeof(BACnetConformanceCode), val.ToString());
                        break;

                    case "bacnetpropertyuitype":
                        val = val.ToString().Trim(new char[] { '"' });
                        val = Enum.Parse(typeof(BACnetPropertyUIType), val.ToString());
                        break;

                    case "bacnetpropertyreferencetype":
                        val = val.ToString().Trim(new char[] { '"' }); ;
                        val = Enum.Parse(typeof(BACnetPropertyReferenceType), val.ToString());
                        break;

                    case "bacnettypes":
                        val = Enum.Parse(typeof(BACnetTypes), val.ToString());
                        break;

                    case "boolean":
                        val = Convert.ToBoolean(val);
                        break;

                    case "int32":
                        val = Convert.ToInt32(val);
                        break;
                }

                prop_info.SetValue(target, val, null);
            }

            return target;
        }
    }
}
