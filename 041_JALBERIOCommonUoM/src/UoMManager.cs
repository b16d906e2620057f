/*
 * Loads a units XML database once into an in-memory XPath document and answers queries about
 * quantities, units, per-system representations and BACnet units by building objects from it on
 * demand. A single instance lives in a static field: GetInstance or CreateInstance creates it,
 * reading Units.xml from the folder given by DBConnections, and FreeInstance drops it so the next
 * call reloads the file. Type lookups walk Types/Type nodes to find the quantity, representations
 * and conversion codes, and UoMs/UoM nodes to get each unit's factors and native systems. Only
 * GetUoMList and GetQuantity(string) cache their results, per instance. Where a system has no
 * entry, lookups fall back from US to UK to SI.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using System.IO;

using System.Xml.XPath;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Types;
using JALBERIO.Common;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.UoM
{
    /// <summary>
    /// Aquesta Classe proporciona una serie de mètodes,estàtics i dinàmics per 
    /// accedir a la informacio de l'estructura d'unitats.
    /// El principal objectiu es abstraure al usuari eds UoM de l'estructura de dades 
    /// que tenim en XML, que es el format d'entrada.
    /// </summary>
    public class UoMManager
    {
        // PROPIETATS
        
        // XPath navigable document
        private XPathDocument _oXPathDocument;

        // Hashtable de persistència del resultat de la primera crida als esquemes.
        private Hashtable _poolUnits;

        // Hashtable de persistència del resultat de la primera crida als esquemes.
        private Hashtable _poolQuantity;
 
        //la nostra instància de UoMManager!!!
        private static UoMManager _theInstance;

        /// <summary>
        /// The whole file is read into an XPathDocument here. A missing file makes OpenRead throw
        /// FileNotFoundException, so no instance is stored and the next GetInstance tries again.
        /// </summary>
        private UoMManager()
        {
            string filePath = Path.Combine(DBConnections.GetInstance().SnvtPath, "Units.xml");
            FileInfo FI = new FileInfo(filePath);
            _oXPathDocument = new XPathDocument(FI.OpenRead());
            _poolUnits = new Hashtable();
            _poolQuantity = new Hashtable();
        }

        /// <summary>
        /// Creates the instance on first use; later calls return the same object, with its caches,
        /// until FreeInstance.
        /// </summary>
        public static UoMManager GetInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new UoMManager();
            }
            return _theInstance;
        }

        /// <summary>
        /// This method explicitly create the instance of UoMManager
        /// </summary>
        public static void CreateInstance()
        {
            // Does nothing when an instance already exists, so the document is not reloaded.
            if (_theInstance == null)
            {
                _theInstance = new UoMManager();
            }
        }
        /// <summary>
        /// This method destroy the instance of the UoMManager
        /// </summary>
        public static void FreeInstance()
        {
            // The caches live in the instance and are discarded with it; the next GetInstance
            // reloads Units.xml.
            _theInstance = null;
        }

        /// <summary>
        /// Builds a new, uncached Quantity for the Quantities/Quantity node with this ID, or
        /// returns null when there is none. The BASEUNIT value is resolved to a unit whose quantity
        /// is this new Quantity, so the quantity and its SI base unit point to each other. The
        /// quantity is always marked as not dimensional.
        /// </summary>
        public IQuantity GetQuantity(int ID)
        {
            IQuantity q = null;
            // XPath navigador
            XPathNavigator xPathNavigator = _oXPathDocument.CreateNavigator();

            String name = null;
            string baseUnit = null;

            // Only the first matching node is used.
            XPathNodeIterator Select = xPathNavigator.Select("//UnitsDB/Quantities/Quantity[ID='" + ID + "']");
            if (Select.MoveNext())
            {
                xPathNavigator = Select.Current;

                name = xPathNavigator.SelectSingleNode("NAME").Value;
                baseUnit = xPathNavigator.SelectSingleNode("BASEUNIT").Value;
            }
            // NAME and BASEUNIT must exist under a found node; otherwise SelectSingleNode returns
            // null and reading Value throws.
            if (name != null)
            {
                BaseUnit unit;
                String quantity;
                // The out quantity text of the base unit is not used here; the unit's quantity is
                // set below instead.
                unit = (BaseUnit)_GetUoM(int.Parse(baseUnit), out quantity);
                IPhysicalUnit iUnit = (IPhysicalUnit)unit;
                q = new Quantity(ID + "", name, false, iUnit);
                // Links the unit back to the quantity created above; without this, the base unit's
                // UnitQuantity would stay null.
                unit.SetQuantity(q);
            }
            return q;
        }

        /// <summary>
        /// Returns a new unit with its quantity attached, or null when no UoM node has this ID. The
        /// quantity comes from GetQuantity(int), which builds its own separate base-unit object
        /// instead of reusing this one.
        /// </summary>
        internal IBaseUnit GetUoM(int uomID)
        {
            String quantity;
            BaseUnit oUnit = (BaseUnit)_GetUoM(uomID, out quantity);
            if (oUnit != null)
            {
                // recuperem la quantytiy
                IQuantity q = GetQuantity(int.Parse(quantity));

                // Li afegim la Quantity
                oUnit.SetQuantity(q);
            }
            return oUnit;
        }

        /// <summary>
        /// Converts through the SI base unit of the shared quantity: from's factors take the value
        /// to the base unit, and to's inverse brings it back. Example: from with A = 1, B = 3, C =
        /// 0 and to with A = 1, B = 0, C = 0 turn 2 into 2000. Units count as compatible only when
        /// their quantities have the same ID, otherwise InvalidDataException is thrown; when either
        /// unit is not a PhysicalUnit, the result stays 0.
        /// </summary>
        public double Convert(double value, IBaseUnit from, IBaseUnit to)
        {
            double result = 0;

            if (from.UnitQuantity.ID == to.UnitQuantity.ID)
            {
                if ((from is PhysicalUnit) && (to is PhysicalUnit))
                {
                    PhysicalUnit origen = (PhysicalUnit)from;
                    PhysicalUnit desti = (PhysicalUnit)to;

                    double aux = origen.ConvertToBaseSIUnit(value);
                    result = desti.ConvertFromBaseSIUnit(aux);
                }
            }
            else
                throw new System.IO.InvalidDataException("The units " + from.Label + " and " + to.Label + " are not compatible.");
            return result;
        }


        /// <summary>
        /// Maps a type ID to its quantity through the type's QUANTITY element and caches the result
        /// under the type ID, so later calls return the same object without touching the document.
        /// A type with no QUANTITY element maps to quantity 11.
        /// </summary>
        public IQuantity GetQuantity(string typeID)
        {
            IQuantity quantity = null;
            if (_poolQuantity.Contains(typeID))
            {
                quantity = (IQuantity)_poolQuantity[typeID];
            }
            else
            {
                XPathNavigator xPathNavigator = _oXPathDocument.CreateNavigator();
                string Quantity;
                XPathNodeIterator Select = xPathNavigator.Select("//UnitsDB/Types/Type[ID='" + typeID + "']/QUANTITY");
                if (Select.MoveNext())
                {
                    Quantity = Select.Current.Value;
                    quantity = GetQuantity(int.Parse(Quantity));
                }
                else
                {
                    quantity = GetQuantity(11);
                }

                // A null result from GetQuantity(int) is cached too; Hashtable.Contains then finds
                // the key, and the method keeps returning null for this type.
                _poolQuantity.Add(typeID, quantity);
            }

            return quantity;
        }

        /// <summary>
        /// Returns null for N2 types. For any other type, it lists every UoM whose QUANTITY matches
        /// the type's quantity, with one SystemUoM per native system of each UoM, grouped by
        /// system.
        /// </summary>
        public ICompatibleUnits GetCompatibleUoMList(INumericType nType)
        {
            IQuantity quantity;
            IPhysicalUnit unit;
            Int32 iFWID = 0;

            CompatibleUnits compatibleUnits = null;

            if ((nType.ID.StartsWith("N2")))
            {
                return compatibleUnits; // A N2 no mostrem unitats compatibles
            }

            compatibleUnits = new CompatibleUnits();

            // The type is identified by its NumericID as text, which is the value matched against
            // Types/Type ID in the queries below.
            String Type = nType.NumericID.ToString();

            quantity = GetQuantity(Type);
            // GetQuantity(string) already substitutes quantity 11 for unknown types, so this
            // second fallback only applies when that lookup returned null.
            if (quantity == null)
            {
                quantity = GetQuantity(11); //Adimensional
            }

            IUnits units;
            units = nType.UnitsOfMeasures;

            // Preparem navegador XPath
            XPathNavigator xPathNavigator = _oXPathDocument.CreateNavigator();
            XPathNodeIterator coUoMs = xPathNavigator.Select("//UnitsDB/UoMs/UoM[QUANTITY='" + quantity.ID + "']");
            
            while (coUoMs.MoveNext())
            {
                xPathNavigator = coUoMs.Current;
                // The unit receives the type's quantity directly, which skips the quantity lookup
                // that GetUoM(int) performs.
                unit = (IPhysicalUnit)_GetUoM(xPathNavigator.SelectSingleNode("ID").ValueAsInt, quantity);              

                // Busquem si existeix la funció de conversió
                XPathNodeIterator xPathIterator = xPathNavigator.Select("//UnitsDB/Types/Type[ID='" + Type + "']/FW_ConversionFunctions/FW_ConversionFunction[@UoMId='" + unit.ID + "']");
                // The search path starts with //, so it searches from the document root rather
                // than under the current UoM. When this unit has no conversion function, the code
                // is -1.
                if (xPathIterator.MoveNext())
                {
                    iFWID = System.Int32.Parse(xPathIterator.Current.GetAttribute("Code", ""));
                }
                else
                {
                    iFWID = -1;
                }               
                
                // Busquem els sistemes en els que esta definit metrics/imperials
                XPathNodeIterator coUoM_Sys = xPathNavigator.Select("//UnitsDB/UoMs/UoM[ID='" + unit.ID + "']/NATIVE_SYSTEMS/System");
                // Each native system adds one entry, and every entry of this UoM shares the same
                // unit object.
                while (coUoM_Sys.MoveNext())
                {           
                    // Any exception here, such as a system name that is not an eMeasureSystem
                    // value, is swallowed, and only that system's entry is skipped.
                    try
                    {
                        eMeasureSystem system = (eMeasureSystem)Enum.Parse(typeof(eMeasureSystem), coUoM_Sys.Current.Value);

                        int decimals = nType.Decimals;

                        // Negative decimals are clamped to 0, and string-typed values always use 6
                        // decimals, which overrides the clamp.
                        if (decimals < 0)
                        {
                            decimals = 0;
                        }

                        if (nType.NativeType == eNativeType.String)
                        {
                            decimals = 6;
                        }

                        // The conversion code found above travels with every system entry of this
                        // unit as its unit ID.
                        SystemUoM SysUoM = new SystemUoM(system, unit, nType, decimals, iFWID);

                        compatibleUnits.Add(system, SysUoM);
                    }
                    catch { }
                }
            }
            
            return compatibleUnits;
        }

        /// <summary>
        /// Gets the UoM for the variable represented by the variableTypeId in the specified 
        /// measurement system
        /// </summary>
        public IBaseUnit GetUoM(INumericType nType, eMeasureSystem system)
        {
            IBaseUnit unit = null;
            // Goes through the cached list. The Units indexer falls back from US to UK to SI, so a
            // type with only an SI representation returns its SI unit for any of those systems,
            // and a chain that reaches a missing SI entry throws UoMException.
            IUnits units = GetUoMList(nType);
            // GetUoMList returns null for non-N2 types whose NumericID is 0, which makes this
            // method return null.
            if (units != null)
            {
                unit = units[system].Unit;
            }

            return unit;
        }
        
        /// <summary>
        /// Returns null when no representation is found. UK falls back to SI, and US falls back to UK
        /// and then to SI.
        /// </summary>
        public string GetUnitLabel(string typeID, eMeasureSystem system)
        {
            // A result of 0 from _GetUnit means there is no representation for that system, and
            // that is what triggers each fallback; any other system value leaves it at 0.
            int iUnit = 0;

            switch (system)
            {
                case eMeasureSystem.SI:     // Busquem SI
                    iUnit = _GetUnit(typeID, "SI");
                    break;

                case eMeasureSystem.UK:     // Busquem UK

                    // busquem al UK
                    iUnit = _GetUnit(typeID, "UK");

                    // si no es , busquem al SI
                    if (iUnit == 0)
                    {
                        iUnit = _GetUnit(typeID, "SI");
                    }

                    break;

                case eMeasureSystem.US:     // Busquem US

                    // si hi es , retornem
                    iUnit = _GetUnit(typeID, "US");

                    // si no es , busquem als UK
                    if (iUnit == 0)
                    {
                        iUnit = _GetUnit(typeID, "UK");
                    }

                    // si no es , busquem al SI
                    if (iUnit == 0)
                    {
                        iUnit = _GetUnit(typeID, "SI");
                    }

                    break;
            }

            string units = null;
            // Only the unit's label is needed, so no quantity is attached to the unit.
            if (iUnit != 0)
            {
                string quantity = "";
                IBaseUnit oUoM = _GetUoM(iUnit, out quantity);
                units = oUoM.Label;
            }
            return units;
        }

        /// <summary>
        /// Returns a list of all available measurement systems
        /// </summary>
        public IList<eMeasureSystem> GetMeasurementSystem(int SNVT, int fwConversionId)
        {
            // Resolves a conversion code to its UoM through the type's FW_ConversionFunction with
            // that Code, then lists that UoM's native systems in document order.
            List<eMeasureSystem> ret = new List<eMeasureSystem>();
            XPathNavigator navigator = _oXPathDocument.CreateNavigator();

            string query = string.Format("//UnitsDB/Types/Type[ID='{0}']/FW_ConversionFunctions/FW_ConversionFunction[@Code='{1}']", SNVT, fwConversionId);
            XPathNavigator uomNode = navigator.SelectSingleNode(query);

            // When no conversion function matches, -1 is used as the UoM ID in the second query.
            string uomID = "-1";
            if (uomNode != null)
            {
                uomID = uomNode.GetAttribute("UoMId", "");
            }

            query = string.Format("//UnitsDB/UoMs/UoM[ID='{0}']/NATIVE_SYSTEMS/System", uomID);

            XPathNodeIterator nodeIt = navigator.Select(query);
            while (nodeIt.MoveNext())
            {
                XPathNavigator node = nodeIt.Current;
                // Unlike in the list builders, an unknown system name here is not caught;
                // Enum.Parse throws ArgumentException to the caller.
                eMeasureSystem system = (eMeasureSystem)Enum.Parse(typeof(eMeasureSystem), node.Value);
                ret.Add(system);
            }

            return ret;
        }

        /// <summary>
        /// Returns a list of all supported native measurement systems
        /// </summary>
        public IEnumerable<eMeasureSystem> GetSupportedMeasurementSystem()
        {
            // Returns a fixed list of SI and US, without UK, built fresh on every call and
            // independent of the document.
            List<eMeasureSystem> ret = new List<eMeasureSystem>();
            ret.Add(eMeasureSystem.SI);
            ret.Add(eMeasureSystem.US);
            return ret;
        }
        
        /// <summary>
        /// Selects every BACnetDefault of the type whose System attribute equals p; the iterator is
        /// empty, not null, when there is none.
        /// </summary>
        private XPathNodeIterator _GetBACnetIterator(String typeID, String p)
        {
            XPathNavigator xPathNavigator = _oXPathDocument.CreateNavigator();

            string path = "//UnitsDB/Types/Type[ID='" + typeID + "']/BACnetDefaults/BACnetDefault[@System='" + p + "']";
            XPathNodeIterator SI = xPathNavigator.Select(path);
            return SI;
        }

        /// <summary>
        /// Returns the UoMId of the type's first Representation for the system, or 0 when the type
        /// has none; a Representation whose UoMId is not numeric makes Int32.Parse throw.
        /// </summary>
        private int _GetUnit(String typeID, String system)
        {
            Int32 idUoM = 0;

            // Navegador XPath
            XPathNavigator xPathNavigator = _oXPathDocument.CreateNavigator();

            XPathNodeIterator Select = xPathNavigator.Select("//UnitsDB/Types/Type[ID='" + typeID + "']/Representations/Representation[@System='" + system + "']");
            if (Select.MoveNext())
            {
                xPathNavigator = Select.Current;
                idUoM = Int32.Parse(xPathNavigator.GetAttribute("UoMId", ""));
            }

            return idUoM;
        }   



        /// <summary>
        /// Builds a PhysicalUnit from the first UoMs/UoM node with this ID, with a null quantity
        /// that callers attach afterwards. sQuantity receives the node's QUANTITY text and stays
        /// null when no node matches, and that null is also what makes the method return null.
        /// NAME, QUANTITY, DESCRIPTION, A, B and C must be present, while FLAT_LABEL falls back to
        /// NAME.
        /// </summary>
        private IBaseUnit _GetUoM(int uomID, out String sQuantity)
        {
            sQuantity = null;
            BaseUnit oUnit = null;

            // XPath navigador
            XPathNavigator xPathNavigator = _oXPathDocument.CreateNavigator();

            String name = "";
            String description = "";
            String a = "";
            String b = "";
            String c = "";
            string sFlatLabel = "";

            XPathNodeIterator Select = xPathNavigator.Select("//UnitsDB/UoMs/UoM[ID='" + uomID + "']");
            List<eMeasureSystem> lSystems = new List<eMeasureSystem>();

            if (Select.MoveNext())
            {
                xPathNavigator = Select.Current;

                name = xPathNavigator.SelectSingleNode("NAME").Value;
                sQuantity = xPathNavigator.SelectSingleNode("QUANTITY").Value;
                description = xPathNavigator.SelectSingleNode("DESCRIPTION").Value;

                XPathNavigator flatLabelNode = xPathNavigator.SelectSingleNode("FLAT_LABEL");
                if(flatLabelNode!=null)
                    sFlatLabel = flatLabelNode.Value;
                else
                    sFlatLabel = name;
              
                // Each factor goes through BaseConverter.FixDecimal before double.Parse, which
                // reads the text with the current culture.
                a = BaseConverter.FixDecimal(xPathNavigator.SelectSingleNode("A").Value);
                b = BaseConverter.FixDecimal(xPathNavigator.SelectSingleNode("B").Value);
                c = BaseConverter.FixDecimal(xPathNavigator.SelectSingleNode("C").Value);

                //Sistemes
                XPathNodeIterator coSys = xPathNavigator.Select("NATIVE_SYSTEMS/System");
                // A native system name that is not an eMeasureSystem value makes Enum.Parse throw
                // out of this method.
                while (coSys.MoveNext())
                {
                    xPathNavigator = coSys.Current;
                    eMeasureSystem system = (eMeasureSystem)Enum.Parse(typeof(eMeasureSystem), xPathNavigator.Value);

                    lSystems.Add(system);
                }
            }

            if (sQuantity != null)
            {
                oUnit = new PhysicalUnit(uomID + "", name, sFlatLabel, description, null, double.Parse(a), double.Parse(b), double.Parse(c), new ReadOnlyList<eMeasureSystem>(lSystems));
            }

            return oUnit;
        }      

        /// <summary>
        /// Variant for callers that already hold the quantity: it attaches that quantity directly
        /// and ignores the QUANTITY text, so no GetQuantity lookup happens.
        /// </summary>
        private BaseUnit _GetUoM(int uomID, IQuantity quantity)
        {
            String q;
            BaseUnit oUnit = (BaseUnit)_GetUoM(uomID, out q);
            if (oUnit != null)
            {
                oUnit.SetQuantity(quantity);
            }
            return oUnit;
        }

        /// <summary>
        /// Like GetCompatibleUoMList, but restricted to UoMs that carry a BACnetId, and it builds
        /// BACnetUnit objects whose quantity is the type's quantity. N2 types return null. Entries
        /// are grouped by system and carry -1 as their unit ID.
        /// </summary>
        public ICompatibleUnits GetBACnetCompatibleUoMList(INumericType nType)
        {
            CompatibleUnits compatibleUnits = null;

            if ((nType.ID.StartsWith("N2")))
            {
                return compatibleUnits; // A N2 no mostrem unitats compatibles
            }

            compatibleUnits = new CompatibleUnits();

            String Type = nType.NumericID.ToString();
            IQuantity quantity = GetQuantity(Type);
            if (quantity == null)
            {
                quantity = GetQuantity(11); //Adimensional
            }

            IUnits units;
            units = nType.UnitsOfMeasures;

            // Preparem navegador XPath
            XPathNavigator xPathNavigator = _oXPathDocument.CreateNavigator();
            XPathNodeIterator coUoMs = xPathNavigator.Select("//UnitsDB/UoMs/UoM[QUANTITY='" + quantity.ID + "']");

            while (coUoMs.MoveNext())
            {
                //Extraction XML data
                xPathNavigator = coUoMs.Current;
                String id    = xPathNavigator.SelectSingleNode("ID").Value;
                string name = xPathNavigator.SelectSingleNode("NAME").Value;
                string description = xPathNavigator.SelectSingleNode("DESCRIPTION").Value;
                // FLAT_LABEL is optional and defaults to NAME; NAME, DESCRIPTION, A, B and C must
                // be present.
                string flagLabel = name;

                XPathNavigator flatLabelNode = xPathNavigator.SelectSingleNode("FLAT_LABEL");
                string a = BaseConverter.FixDecimal(xPathNavigator.SelectSingleNode("A").Value);
                string b = BaseConverter.FixDecimal(xPathNavigator.SelectSingleNode("B").Value);
                string c = BaseConverter.FixDecimal(xPathNavigator.SelectSingleNode("C").Value);

                if (flatLabelNode != null)
                    flagLabel = flatLabelNode.Value;

                //BACnetID 
                XPathNavigator bacnetIdNode = xPathNavigator.SelectSingleNode("BACnetId");
                // A UoM without a BACnetId node keeps -1 and is left out; a BACnetId that is
                // present must parse as an integer.
                int bacnetID = -1;
                if (bacnetIdNode != null)
                    bacnetID = Int32.Parse(bacnetIdNode.Value);

                // only BACnet units
                if (bacnetID > -1)
                {
                    //METRIC_SYSTEM && IMPERIAL_SYSTEMS
                    List<eMeasureSystem> zSystems = new List<eMeasureSystem>();
                    XPathNodeIterator coSys = xPathNavigator.Select("BACnet_SYSTEMS/System");
                    // Units without any BACnet_SYSTEMS entry use their NATIVE_SYSTEMS entries
                    // instead.
                    if (coSys.Count == 0)
                    {
                        coSys = xPathNavigator.Select("NATIVE_SYSTEMS/System"); // Suport 4.0
                    }

                    while (coSys.MoveNext())
                    {
                        // This parse is outside the try block, so an unknown system name throws
                        // out of the method.
                        eMeasureSystem system = (eMeasureSystem)Enum.Parse(typeof(eMeasureSystem), coSys.Current.Value);
                        zSystems.Add(system);
                    }

                    // One BACnetUnit object is shared by the entries of all its systems.
                    BACnetUnit unit = new BACnetUnit(
                                            id, 
                                            name, 
                                            flagLabel, 
                                            description, 
                                            quantity, 
                                            double.Parse(a), 
                                            double.Parse(b), 
                                            double.Parse(c), 
                                            new ReadOnlyList<eMeasureSystem>(zSystems),
                                            bacnetID
                                        );

                    foreach(eMeasureSystem system in zSystems)
                    {
                        // A failure in any step, including GetBACnetDefault, skips only this
                        // system's entry.
                        try
                        {
                            int bacnetDefaut = GetBACnetDefault(Type, system);

                            int decimals = nType.Decimals;

                            if (decimals < 0)
                            {
                                decimals = 0;
                            }

                            if (nType.NativeType == eNativeType.String)
                            {
                                decimals = 6;
                            }

                            // IsDefault is only ever set to true. Because the unit is shared, a
                            // match for any one system marks it as the default in every system's
                            // entry.
                            if (bacnetDefaut == unit.BACnetId)
                            {
                                (unit as BACnetUnit).IsDefault = true;
                            }
                            
                            SystemUoM SysUoM = new SystemUoM(system, unit, nType, decimals, -1);

                            compatibleUnits.Add(system, SysUoM);
                        }
                        catch { }
                    }
                }
            }

            return compatibleUnits;
        }

        /// <summary>
        /// Returns the BACnetId attribute of the type's first BACnetDefault for the system, or -1
        /// when none is found. UK falls back to SI, and US falls back to UK and then to SI. For
        /// example, a type whose only default is for SI gives that SI ID for all three systems.
        /// </summary>
        public int GetBACnetDefault(string typeID, eMeasureSystem system)
        {
            XPathNavigator xPathNavigator = _oXPathDocument.CreateNavigator();
            XPathNodeIterator xPathIterator = null;

            int result = -1;
            switch (system)
            {
                case eMeasureSystem.SI:     // Busquem SI
                    xPathIterator = _GetBACnetIterator(typeID, "SI");
                    break;

                case eMeasureSystem.UK:     // Busquem UK
                    if (xPathIterator == null)
                        xPathIterator = _GetBACnetIterator(typeID, "UK");

                    if (xPathIterator == null || xPathIterator.Count == 0)
                        xPathIterator = _GetBACnetIterator(typeID, "SI");
                    break;

                case eMeasureSystem.US:     // Busquem US

                    if (xPathIterator == null)
                        xPathIterator = _GetBACnetIterator(typeID, "US");

                    if (xPathIterator == null || xPathIterator.Count == 0)
                        xPathIterator = _GetBACnetIterator(typeID, "UK");

                    if (xPathIterator == null || xPathIterator.Count == 0)
                        xPathIterator = _GetBACnetIterator(typeID, "SI");

                    break;
            }

            if (xPathIterator.MoveNext())
            {
                result = Int32.Parse(xPathIterator.Current.GetAttribute("BACnetId", ""));
            }

            return result;
        }

        /// <summary>
        /// Returns the per-system representations of a type, cached in _poolUnits. N2 types get a
        /// single adimensional SI entry keyed by their ID. Other types are keyed by Name followed
        /// by ID, get one entry per Representation node, and return null when NumericID is 0.
        /// </summary>
        public IUnits GetUoMList(INumericType nType)
        {
            IUnits units = null;
            string sReturn;

            if ((nType.ID.StartsWith("N2")))
            {
                //Teoricament si el primer carácter és una N, uns altres caràcter també ho és
                sReturn = nType.ID;
                // This new Units is discarded when the pool already holds one for the key.
                units = new Units();

                if (_poolUnits.Contains(sReturn))
                {
                    units = (IUnits)_poolUnits[sReturn];
                }
                else
                {
                    // No es cap enumerat ni boolea
                    // El posem ADiemnsional
                    List<eMeasureSystem> lSystems = new List<eMeasureSystem>();
                    lSystems.Add(eMeasureSystem.SI);
                    lSystems.Add(eMeasureSystem.UK);
                    lSystems.Add(eMeasureSystem.US);

                    IQuantity idUoM = GetQuantity(11);
                    // The placeholder unit has factors A = 1, B = 0, C = 0, so its conversions
                    // return the value unchanged: 5 x 1 x 10^0 + 0 = 5.
                    IBaseUnit oUoM = new PhysicalUnit("X", "#", "", "Adimensional", idUoM, 1, 0, 0, new ReadOnlyList<eMeasureSystem>(lSystems));
                    int decimals = 0;

                    // These three N2 type IDs use 4 decimals; every other N2 type uses 0.
                    if (nType.ID == "N2_Region_5" || nType.ID == "N2_Region_1" || nType.ID == "N2_Region_3")
                    {
                        decimals = 4;
                    }

                    SystemUoM oSUoM = new SystemUoM(eMeasureSystem.SI, oUoM, nType, decimals, 0);
                    // Only SI is stored; the Units indexer resolves UK and US to this same entry.
                    units.Add(eMeasureSystem.SI, oSUoM);

                    _poolUnits.Add(sReturn, units);
                }
            }
            else
            {
                int iCounter = 0;

                int tipus = nType.NumericID;
                // For example, Name "A" and ID "B" give the pool key "AB".
                sReturn = nType.Name + nType.ID;

                // A NumericID of 0 skips the lookup, so units stays null and nothing is cached.
                if (tipus != 0)
                {
                    string type = tipus.ToString();

                    //Primer mirem si l'hi tenim a la pool
                    if (_poolUnits.Contains(sReturn))
                    {
                        units = (IUnits)_poolUnits[sReturn];
                    }
                    else
                    {
                        String system = "";
                        String uom = "";
                        String decimals = "";
                        String fw_id = "0";


                        XPathNavigator xPathNavigator = _oXPathDocument.CreateNavigator();
                        XPathNodeIterator coReps = xPathNavigator.Select("//UnitsDB/Types/Type[ID='" + type + "']/Representations/Representation");
                        units = new Units();

                        while (coReps.MoveNext())
                        {
                            // iCounter counts Representation nodes, including those whose UoM is
                            // not found.
                            iCounter++;
                            xPathNavigator = coReps.Current;
                            system = xPathNavigator.GetAttribute("System", "");


                            uom = xPathNavigator.GetAttribute("UoMId", "");

                            // GetUoM(int) attaches the unit's own quantity, looked up by its
                            // QUANTITY text, and returns null when the UoM ID has no node.
                            IBaseUnit oUnit = GetUoM(int.Parse(uom));

                            decimals = xPathNavigator.GetAttribute("Decimals", "");
                            // Representations without a Decimals attribute use 0 decimals.
                            if (decimals == "")
                                decimals = "0";

                            // Funció de conversió
                            XPathNodeIterator xPathIterator = xPathNavigator.Select("//UnitsDB/Types/Type[ID='" + type + "']/FW_ConversionFunctions/FW_ConversionFunction[@UoMId='" + uom + "']");
                            // The search path is absolute from the document root; when this UoM
                            // has no conversion function, the code is 0.
                            if (xPathIterator.MoveNext())
                            {
                                fw_id = xPathIterator.Current.GetAttribute("Code", "");
                            }
                            else
                                fw_id = "0";

                            if (oUnit != null)
                            {
                                eMeasureSystem eSystem = (eMeasureSystem)Enum.Parse(typeof(eMeasureSystem), system);

                                SystemUoM oSUoM = new SystemUoM(eSystem, oUnit, nType, Int32.Parse(decimals), Int32.Parse(fw_id));
                                // Units.Add throws when two representations name the same system.
                                units.Add(eSystem, oSUoM);
                            }
                        }

                        // The adimensional fallback applies only when the type has no
                        // Representation nodes at all; if nodes exist but none of their units are
                        // found, the cached Units stays empty.
                        if (iCounter == 0) // si no hi ha unitats canviem al UoM x
                        {
                            IQuantity idUoM = GetQuantity(11);
                            List<eMeasureSystem> lSystems = new List<eMeasureSystem>();
                            lSystems.Add(eMeasureSystem.SI);
                            lSystems.Add(eMeasureSystem.UK);
                            lSystems.Add(eMeasureSystem.US);

                            IBaseUnit oUoM = new PhysicalUnit("X", "#", "", "Adimensional", idUoM, 1, 0, 0, new ReadOnlyList<eMeasureSystem>(lSystems));
                            int iDecimals = 0;

                            // String and Address types get 6 decimals here, whereas the N2 path
                            // chooses its decimals by type ID.
                            if (nType.NativeType == eNativeType.String || nType.NativeType == eNativeType.Address)
                            {
                                iDecimals = 6;
                            }

                            SystemUoM oSUoM = new SystemUoM(eMeasureSystem.SI, oUoM, nType, iDecimals, 0);
                            units.Add(eMeasureSystem.SI, oSUoM);
                        }

                        // Later calls with the same key return this same object without reading
                        // the document.
                        _poolUnits.Add(sReturn, units);
                    }
                }
            }

            return units;
        }
    }
}
