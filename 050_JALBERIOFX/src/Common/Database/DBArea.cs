/*
 * Holds one area of a database image as a set of tables keyed by table key; it builds the default
 * tables for each area type, and it serializes, sizes and checksums those tables. Construction can
 * fill the dictionary through the virtual CreateInnerTablesAndAreas. After that, tables are added
 * or replaced with AddTable and SetTable and read back with GetTable or ContainsTable. GetBytes,
 * GetSize and CalculateChecksum all walk the same dictionary, so they see the tables in its
 * enumeration order. GetHexValue and ToString are built on GetBytes. The shared state is the table
 * dictionary plus the area type, which only the constructor assigns.
 */
namespace JALBERIO.FX.Common.Database
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using JALBERIO.Common.Application.Compiler;
	
    using JALBERIO.Utilities.Collections.Generics;
    using JALBERIO.Utilities.Converters;
    using JALBERIO.Common.Utilities;
    using JALBERIO.Utilities.DesignByContract;

    /// <summary>
    /// Base class for a database Area. An Area contains <see cref="DBTable">Tables</see>
    /// </summary>
    public class DBArea : IDBArea
    {
        /// <summary>
        /// Modulus for the running checksum; 65536 keeps the sum within 0..65535, the full range of
        /// the ushort that CalculateChecksum returns.
        /// </summary>
        protected const int MAX_DIM_CHK = 65536;

        private const int DIM_CHECKSUM = 2;

        /// <summary>
        /// Chooses which tables CreateInnerTablesAndAreas builds and which name ToString prints.
        /// </summary>
        private eDBArea m_AreaType;

        /// <summary>
        /// Area's table list. Dictionary for faster searching.
        /// </summary>
        private Dictionary<ITableKey, DBTable> m_Tables; 

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="areaType">Type of the area</param>
        public DBArea(eDBArea areaType)
            : this(areaType, false)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="areaType">Type of the area</param>
        /// <param name="createInnerStructure">Defines if the area and its tables are created when object is created. To be set only
        /// by main by override classes</param>
        public DBArea(eDBArea areaType, bool createInnerStructure) 
        {
            // The area type must be set before the optional build below, because
            // CreateInnerTablesAndAreas switches on it.
            m_AreaType = areaType;

            // The dictionary must exist before CreateInnerTablesAndAreas runs, since that method
            // adds straight into it.
            m_Tables = new Dictionary<ITableKey, DBTable>();

            if (createInnerStructure)
            {
                // This is a virtual call from a constructor, so a derived override runs before the
                // derived constructor body; the override cannot depend on fields that the derived
                // constructor sets.
                CreateInnerTablesAndAreas();
            }
        }

		/// <summary>
        /// Sets the table.
        /// </summary>
        /// <param name="table">The table.</param>
        public virtual void SetTable(IDBTable table)
        {
            // Replace-or-add: an existing entry under the same key is overwritten. In contrast,
            // AddTable uses Dictionary.Add and throws ArgumentException on a duplicate key.
            if (m_Tables.ContainsKey(table.TableType))
            {
                m_Tables[table.TableType] = table as DBTable;
            }
            else
            {
                m_Tables.Add(table.TableType, table as DBTable);
            }
        }

        public eDBArea AreaType
        {
            get { return m_AreaType; }
        }

        /// <summary>
        /// Search a Table between the persistence tables
        /// </summary>
        /// <param name="tableKey">table type that we search</param>
        /// <returns>Table found</returns>
        public IDBTable GetTable(ITableKey tableKey)
        {
            // TryGetValue leaves table as null when the key is absent, so the assertion below is
            // the only check that a lookup succeeded.
            DBTable table = null;

            m_Tables.TryGetValue(tableKey, out table);

            // The failure message names the table's enum value through EnumStringConverter, so the
            // missing table can be identified.
            Check.Assert(
                table != null,
                "Table '" + EnumStringConverter.EnumToString(tableKey.Type) + "' not found in this Area.");

            return table;
        }

        /// <summary>
        /// Search a Table between the persistence tables
        /// </summary>
        /// <param name="tableType">table type that we search</param>
        /// <returns>Table found</returns>
        public IDBTable GetTable(eDBTable tableType)
        {
            DBTable table = null;
            // A fresh key is built from the enum value, so the lookup only matches if TableKey's
            // equality and hash code treat equal enum values as equal keys.
            TableKey key = new TableKey(tableType);

            m_Tables.TryGetValue(key, out table);

            Check.Assert(
                table != null,
                "Table '" + EnumStringConverter.EnumToString(tableType) + "' not found in this Area.");

            return table;
        }

        /// <summary>
        /// Search an Area between the inner areas structure
        /// </summary>
        /// <param name="areaType">area type that we search</param>
        /// <returns>DBArea found</returns>
        public virtual IDBArea GetArea(eDBArea areaType)
        {
            // The base area has no nested areas and answers null for every type; subclasses that
            // hold inner areas override this.
            return null;
        }

        #region Area conversion methods

        /// <summary>
        /// Concatenates the serialized form of each table into one buffer. Nothing separates the
        /// tables, so the layout depends entirely on the dictionary's enumeration order.
        /// </summary>
        public virtual byte[] GetBytes()
        {
            DBTable.ByteArray bytes = new DBTable.ByteArray();

            //create final byte array looping persistence tables
            foreach (DBTable oTable in m_Tables.Values)
            {
                // GetByteArray is used here, while CalculateChecksum reads GetBytes from each
                // table; keep that in mind if either method on DBTable changes.
                bytes.AddRange(oTable.GetByteArray());
            }

            return bytes.ToArray();
        }

        /// <summary>
        /// Gets the hex value, with complete header information
        /// </summary>
        /// <returns></returns>
        public string GetHexValue()
        {
            // The hex text comes from the same bytes as GetBytes, so overrides of GetBytes in
            // subclasses change it too.
            byte[] bytes = GetBytes();
            return BaseConverter.ByteToHex(bytes);
        }

        /// <summary>
        /// Adds up each table's Size property and does not serialize anything; an empty area
        /// returns 0.
        /// </summary>
        public virtual int GetSize()
        {
            int size = 0;

            //sum the sizes looping persistence tables
            foreach (DBTable oTable in m_Tables.Values)
            {
                size += oTable.Size;
            }

            return size;
        }

        #endregion

        #region General Utilities Methods

        /// <summary>
        /// returns if the area contains specified table
        /// </summary>
        /// <param name="tableType"></param>
        /// <returns></returns>
        public bool ContainsTable(eDBTable tableType)
        {
            // Wraps the enum in a new TableKey and defers to the key-based overload, so both
            // overloads answer through the same dictionary lookup.
            return ContainsTable(new TableKey(tableType));
        }

        /// <summary>
        /// returns if the area contains specified table
        /// </summary>
        /// <param name="tableKey"></param>
        /// <returns></returns>
        public bool ContainsTable(ITableKey tableKey)
        {
            // Same lookup as GetTable but without the assertion, so callers can probe for optional
            // tables safely before fetching them.
            return m_Tables.ContainsKey(tableKey);
        }

        /// <summary>
        /// Add the Table specified
        /// </summary>
        /// <param name="oTable"></param>
        public void AddTable(DBTable oTable)
        {
            // Stores the table under its own TableType; a second table with an equal key makes
            // Dictionary.Add throw ArgumentException.
            m_Tables.Add(oTable.TableType, oTable);
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DBTable> Tables
        {
            get
            {
                // A new ReadOnlyList wrapper over the dictionary values is built on every read, so
                // callers get no Add or Remove access to the area's tables.
                return new ReadOnlyList<DBTable>(m_Tables.Values);
            }
        }

        #endregion

        #region Checksum implementation

        /// <summary>
        /// Sums every byte of every table except CHK, modulo 65536. For example, two tables holding
        /// bytes {0xFF} and {0x02} give 255 + 2 = 257.
        /// </summary>
        public virtual ushort CalculateChecksum()
        {
            byte[] oStream;

            #region Calculate the Checksum
            // Kept in 0..65535 by the modulo in the loop, so adding one byte (at most 255) can
            // never overflow an int.
            int iChecksum = 0;
            DBTable oTable;

            foreach (DBTable t in this.Tables)
            {
                oTable = t;

                //There are some tables that do not count with chechsum! ex:CHK
                switch (oTable.TableType.Type)
                {
                    // HeaderDatabase takes the same path as the default case; it has its own label
                    // but no different handling.
                    case eDBTable.HeaderDatabase:
                        oStream = oTable.GetBytes();
                        break;
                    // The CHK table is left out so that the stored checksum does not feed into its
                    // own calculation; a null stream makes the loop below skip it.
                    case eDBTable.CHK:
                        oStream = null; //doesn't count calculation
                        break;
                    default:
                        oStream = oTable.GetBytes();
                        break;
                }

                if (oStream != null)
                {
                    for (int i = 0; i < oStream.Length; i++)
                    {
                        // Reducing after every byte keeps the value wrapped. For example, a
                        // running 65535 plus a byte of 3 gives 65538 % 65536 = 2.
                        iChecksum = (iChecksum + oStream[i]) % DBArea.MAX_DIM_CHK;
                    }
                }
            }

            #endregion

            // The cast loses nothing because iChecksum is always below 65536 here.
            return (ushort)iChecksum;
        }

        #endregion

        #region Object overrides

        public override string ToString()
        {
            string sHexValue = GetHexValue();

            // Dividing the hex length by two prints a byte count; a 10-character hex string shows
            // as "(5)".
            return EnumStringConverter.EnumToString(this.m_AreaType) +
                     " (" + sHexValue.Length / 2 + ") => " + sHexValue;
        }

        #endregion



        /// <summary>
        /// Fills an empty dictionary with the default tables for m_AreaType. It uses Dictionary.Add
        /// throughout, so running it a second time on the same area throws on the first duplicate
        /// key.
        /// </summary>
        protected virtual void CreateInnerTablesAndAreas()
        {

            // Every area type not listed falls through to the default branch and throws, so a new
            // eDBArea value needs a case here before it can be built with createInnerStructure
            // set.
            switch (m_AreaType)
            {
                case eDBArea.MainDB:
                    // The dictionary key is built here rather than taken from the table's
                    // TableType, unlike AddTable and SetTable.
                    m_Tables.Add(new TableKey(eDBTable.Header), new DBHeaderTable(new TableKey(eDBTable.Header)));
                    // The pointers table is constructed without a key, so it is only reachable
                    // through the explicit Pointers key given here.
                    m_Tables.Add(new TableKey(eDBTable.Pointers), new DBPointersTable(false));
                    // Plain tables are created in a loop, with the key and the table's own key
                    // built from the same enum value.
                    foreach (eDBTable table in new eDBTable[] { eDBTable.Objects, eDBTable.NV, eDBTable.CP, eDBTable.N2, eDBTable.LON, eDBTable.CPValues })
                        m_Tables.Add(new TableKey(table), new DBTable(new TableKey(table)));
                    break;

                case eDBArea.DisplayDB:
                    // The display area holds a single plain table.
                    m_Tables.Add(new TableKey(eDBTable.DisplaySchneider), new DBTable(new TableKey(eDBTable.DisplaySchneider)));
                    break;

                case eDBArea.BPT:
                    
                    // BPT and Pcuipr use the specialized header and pointers classes, while
                    // Honeywell and Bacnet store HeaderDatabase as a plain DBTable.
                    m_Tables.Add(  new TableKey( eDBTable.HeaderDatabase ),
                                        new DBHeaderTable (new TableKey(eDBTable.HeaderDatabase)));
                    
                    m_Tables.Add(  new TableKey( eDBTable.DatabasePointers ),
                                        new DBPointersTable(false));	

                    m_Tables.Add(  new TableKey( eDBTable.DBImageTableContent ),
                                        new DBTable(new TableKey( eDBTable.DBImageTableContent )));

                    m_Tables.Add(  new TableKey( eDBTable.Constants ),
                                        new DBTable(new TableKey( eDBTable.Constants )));

                    m_Tables.Add(  new TableKey( eDBTable.Events ),       
                                        new DBTable(new TableKey( eDBTable.Events )));

                    m_Tables.Add(  new TableKey( eDBTable.Triggers ),     
                                        new DBTable(new TableKey( eDBTable.Triggers )));

                    m_Tables.Add(  new TableKey( eDBTable.Logic ),        
                                        new DBTable(new TableKey( eDBTable.Logic )));

                    // BPT is the only area built with a CHK table, which CalculateChecksum leaves
                    // out of its sum.
                    m_Tables.Add(  new TableKey( eDBTable.CHK ),          
                                        new DBTable(new TableKey( eDBTable.CHK )));
                    break;

                case eDBArea.Header:
                    m_Tables.Add(  new TableKey( eDBTable.HeaderDatabase ),
                                        new DBHeaderTable (new TableKey(eDBTable.HeaderDatabase)));
                    break;

                case eDBArea.Honeywell:
                    // Same key as in the BPT and Header areas, but here it holds a plain DBTable,
                    // so code that needs the header class cannot assume it for every area.
                    m_Tables.Add(  new TableKey( eDBTable.HeaderDatabase ),
                                        new DBTable(new TableKey( eDBTable.HeaderDatabase )));

                    m_Tables.Add(  new TableKey( eDBTable.Networks ),		 
                                        new DBTable(new TableKey( eDBTable.Networks )));

                    m_Tables.Add(  new TableKey( eDBTable.Equipments ),		 
                                        new DBTable(new TableKey( eDBTable.Equipments )));

                    m_Tables.Add(  new TableKey( eDBTable.DBTableEditor ),	 
                                        new DBTable(new TableKey( eDBTable.DBTableEditor )));

                    m_Tables.Add(  new TableKey( eDBTable.Triggers ),     
                                        new DBTable(new TableKey( eDBTable.Triggers )));

                    m_Tables.Add(  new TableKey( eDBTable.Models ),			 
                                        new DBTable(new TableKey( eDBTable.Models )));

                    m_Tables.Add(  new TableKey( eDBTable.Applications ),		 
                                        new DBTable(new TableKey( eDBTable.Applications )));

                    m_Tables.Add(  new TableKey( eDBTable.Controllers ),   
                                        new DBTable(new TableKey( eDBTable.Controllers )));

                    m_Tables.Add(  new TableKey( eDBTable.SystemVariablesTable ),   
                                        new DBTable(new TableKey( eDBTable.SystemVariablesTable )));
                    break;

                case eDBArea.Bacnet:
                    m_Tables.Add(  new TableKey( eDBTable.HeaderDatabase ),
                                        new DBTable(new TableKey( eDBTable.HeaderDatabase )));

                    m_Tables.Add(  new TableKey( eDBTable.Networks ),		 
                                        new DBTable(new TableKey( eDBTable.Networks )));

                    m_Tables.Add(  new TableKey( eDBTable.DBTableEditor ),					
                                        new DBTable(new TableKey( eDBTable.DBTableEditor )));

                    m_Tables.Add(  new TableKey( eDBTable.Models ),			 
                                        new DBTable(new TableKey( eDBTable.Models )));

                    m_Tables.Add(  new TableKey( eDBTable.Applications ),		 
                                        new DBTable(new TableKey( eDBTable.Applications )));

                    m_Tables.Add(  new TableKey( eDBTable.Controllers ),   
                                        new DBTable(new TableKey( eDBTable.Controllers )));

                    m_Tables.Add(  new TableKey( eDBTable.SystemVariablesTable ),   
                                        new DBTable(new TableKey( eDBTable.SystemVariablesTable )));
                    break;

                case eDBArea.Pcuipr:
                    m_Tables.Add(  new TableKey( eDBTable.HeaderDatabase ),
                                        new DBHeaderTable (new TableKey(eDBTable.HeaderDatabase)));

                    // Pcuipr passes true to DBPointersTable, whereas MainDB and BPT pass false.
                    m_Tables.Add(  new TableKey( eDBTable.DatabasePointers ),
                                        new DBPointersTable(true));	

                    m_Tables.Add(  new TableKey( eDBTable.EquipmentConnection ),	         
                                        new DBTable(new TableKey( eDBTable.EquipmentConnection )));

                    m_Tables.Add(  new TableKey( eDBTable.Networks ),		 
                                        new DBTable(new TableKey( eDBTable.Networks )));

                    m_Tables.Add(  new TableKey( eDBTable.ModelConnection ),			     
                                        new DBTable(new TableKey( eDBTable.ModelConnection )));

                    m_Tables.Add(  new TableKey( eDBTable.Triggers ),     
                                        new DBTable(new TableKey( eDBTable.Triggers )));

                    m_Tables.Add(  new TableKey( eDBTable.Logic ),        
                                        new DBTable(new TableKey( eDBTable.Logic )));

                    m_Tables.Add(  new TableKey( eDBTable.ModelPointConnection ),		     
                                        new DBTable(new TableKey( eDBTable.ModelPointConnection )));
                    break;

                case eDBArea.SystemControl:
                    m_Tables.Add(  new TableKey( eDBTable.EventExpression ),   
                                        new DBTable(new TableKey( eDBTable.EventExpression )));

                    m_Tables.Add(  new TableKey( eDBTable.SystemVariablesTable ),   
                                        new DBTable(new TableKey( eDBTable.SystemVariablesTable )));
                    break;

                case eDBArea.BacnetDevices:
                    m_Tables.Add(  new TableKey( eDBTable.BacnetDevicesEditor ),  
                                        new DBTable(new TableKey( eDBTable.BacnetDevicesEditor )));
                    break;

                case eDBArea.HumanInterface:
                    m_Tables.Add(  new TableKey( eDBTable.HmiPollDefinitionEditor ),   
                                        new DBTable(new TableKey( eDBTable.HmiPollDefinitionEditor )));

                    m_Tables.Add(  new TableKey( eDBTable.HmiAlarmsAndUsers ),   
                                        new DBTable(new TableKey( eDBTable.HmiAlarmsAndUsers )));

                    m_Tables.Add(  new TableKey( eDBTable.HmiDescriptionLabelsEditor ),   
                                        new DBTable(new TableKey( eDBTable.HmiDescriptionLabelsEditor )));

                    m_Tables.Add(  new TableKey( eDBTable.HmiDeviceDescriptor ),   
                                        new DBTable(new TableKey( eDBTable.HmiDeviceDescriptor )));
                    break;

                case eDBArea.InterProtocol:
                    m_Tables.Add(  new TableKey( eDBTable.Equipments ),		 
                                        new DBTable(new TableKey( eDBTable.Equipments )));
                    break;

                case eDBArea.Daliipr:
                    m_Tables.Add(  new TableKey( eDBTable.FunctionsMnemotics ), 
                                        new DBTable( new TableKey( eDBTable.FunctionsMnemotics )));

                    m_Tables.Add(  new TableKey( eDBTable.PointTypes ),   
                                        new DBTable(new TableKey( eDBTable.PointTypes )));


                    m_Tables.Add(  new TableKey( eDBTable.PointTypesExt ),	
                                        new DBTable(new TableKey( eDBTable.PointTypesExt )));


                    m_Tables.Add(  new TableKey( eDBTable.DBTableEditor ),		  
                                        new DBTable(new TableKey( eDBTable.DBTableEditor )));


                    m_Tables.Add(  new TableKey( eDBTable.DBImageTableEditor ),  
                                        new DBTable(new TableKey( eDBTable.DBImageTableEditor )));


                    m_Tables.Add(  new TableKey( eDBTable.Opcodes ),			  
                                        new DBTable(new TableKey( eDBTable.Opcodes )));
                    break;

                case eDBArea.Controllers:
                    m_Tables.Add(  new TableKey( eDBTable.Controllers ),   
                                        new DBTable(new TableKey( eDBTable.Controllers )));
                    break;

                case eDBArea.InterNetworkModules:
                    m_Tables.Add(  new TableKey( eDBTable.InterNetworkModulesEditor ),   
                                        new DBTable(new TableKey( eDBTable.InterNetworkModulesEditor )));
                    break;

                case eDBArea.HardwiredInputs:
                    // HardwiredInputs builds the same single Controllers table as the Controllers
                    // area, so the two can only be told apart by AreaType.
                    m_Tables.Add(  new TableKey( eDBTable.Controllers ),   
                                        new DBTable(new TableKey( eDBTable.Controllers )));
                    break;

                // Any eDBArea value without a case ends here with a general Exception, which
                // escapes from the constructor when createInnerStructure is true.
                default: throw new System.Exception("Unknown Area");
            }


        }
    }
}
