using System;
using System.Drawing;

using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Objects.XTXP 
{
    
    #region XTXPObject

    /// <summary>
    /// Class XTXPObject is the native object class for XT_XP objects.
    /// </summary>
    [Serializable]
	public class XTXPObject : NativeObject, IXtXpObject {
        protected string msPath;
		#region Custom Type Definitions
		/// <summary>
		/// This is added to the CDB length once when at least one AO is present.
		/// </summary>
		private const int DIM_CDB_XTXP_CDB_SIZE = 2;
		private const int DIM_CDB_XTXP_DDB_SIZE = 2;
		private const int DIM_CDB_XTXP_HEADER = 7;
		private const int DIM_CDB_XTXP_NUM_POINTS = 1;
		private const int DIM_CDB_XTXP_SPARE = 4;
		private const string SW_ID_OBJ_XT_XP = "O_XT9100_id";
		/// <summary>
		/// This is the base CDB length, before any per-point terms are added.
		/// </summary>
		private const short XTXP_CDB_FIXED_DIM = 25;
		/// <summary>
		/// This is the base size added by GetObjectOutputsOffset.
		/// </summary>
		private const short XTXP_DDB_FIXED_DIM = 6;
		private const short XTXP_SHDB_FIXED_DIM = 26;
		#endregion
		#region Datamembers
		private string msXTIOMAP;
		private string msXTIOTYP;
		private string msXTIOMOD;
		private byte mbtNumMods;
		private byte mbtNumCnts;
		private byte mshCDBLen;
		private byte mbtNumAIs;
		private byte mbtNumAOs;
		private byte mbtNumDIs;
		private byte mbtNumDOs;
		private System.Collections.Generic.List<IXPModule> moModules ;
        private XTXPConfigTabElement moConfigurationElement;
        private int msIndex;
        private string m_strFirstModuleID;
        private XTXPConfigurationTable moConfigTab = new XTXPConfigurationTable();
        private Attributes maAttributes = new Attributes();
        #endregion
       
		
		/// <summary>
		/// Constructor of class XTXPObject
		/// </summary>
		/// <param name="path"></param>
		/// <param name="name"></param>
		/// <param name="description"></param>
		/// <param name="icon"></param>
		/// <param name="swID"></param>
		/// <param name="category"></param>
		/// <param name="fwSize"></param>
		/// <param name="fwID"></param>
        public XTXPObject(string path, 
                          string name,
                          string description,
                          Icon icon,
                          string swID,
                          string category,
                          IFwDimension fwSize,
                          Int16 fwID) :  base(name, description, icon, swID, category, fwSize,fwID)
        { 
            // The resulting path is <path>\O_XT9100_id\, with a trailing separator, and it is
            // passed to each XPModule that is created.
            this.msPath = path + "\\" + SW_ID_OBJ_XT_XP + "\\";
            this.moModules = new System.Collections.Generic.List<IXPModule>(); 
        }
		/// <summary>
		/// This method will return the  value of private filed mshCDBLen.
		/// </summary>
        public byte CDBLength
        {
            get { return mshCDBLen;}
        }
		/// <summary>
		/// This method will creats the modules based on specific row and column entries from configuration table.
		/// </summary>
		/// <param name="rowIndex"></param>
		/// <param name="colIndex"></param>
		/// <param name="oModules"></param>
        internal void CreateModules(byte rowIndex, 
                                    byte colIndex, 
                                    System.Collections.Generic.List<IXPModule> oModules)
        {
            this.mbtNumAIs = 0;
            this.mbtNumAOs = 0;
            this.mbtNumDIs = 0;
            this.mbtNumDOs = 0;

            // The totals are reset first, because this overload adds the totals from the caller's
            // list and not from the table's module strings.
            this.moConfigurationElement = moConfigTab.LoadTabElement(rowIndex, colIndex);
            this.msXTIOMAP = this.moConfigurationElement.XTIOMAP;
            this.msXTIOTYP = this.moConfigurationElement.XTIOTYP;
            this.msXTIOMOD = this.moConfigurationElement.XTIOMOD;
            this.mbtNumMods = this.moConfigurationElement.NumberOfModules;
            this.mbtNumCnts = this.moConfigurationElement.NumberOfCounters;
            // The list is kept by reference, so later changes the caller makes to oModules show up
            // in ExpModules.
            this.moModules = oModules;

            if (this.mbtNumMods > 0)
            {
                // Every item must be an XPModule, or the cast in the foreach throws
                // InvalidCastException.
                foreach (XPModule oModule in oModules)
                {
                   
                    // Each total is held in a byte, so a sum above 255 wraps around without any
                    // error.
                    this.mbtNumAIs = (byte) (this.mbtNumAIs + oModule.NumAIs);
                    this.mbtNumAOs = (byte) (this.mbtNumAOs + oModule.NumAOs);
                    this.mbtNumDIs = (byte) (this.mbtNumDIs + oModule.NumDIs);
                    this.mbtNumDOs = (byte) (this.mbtNumDOs + oModule.NumDOs);
                }

                // The CDB length is recomputed only when the table entry has modules; otherwise
                // the earlier CDBLength is left in place.
                this.pCalculateCDBLength();
            }
        }
		/// <summary>
		/// This method will calculate the offset of the object outputs.
		/// </summary>
		/// <returns></returns>
        public short GetObjectOutputsOffset() 
        {
            short shAIModifier;
            short shRet;

            // One extra slot is counted when any AI is present.
            if (this.mbtNumAIs > 0)
                shAIModifier = 1;
            else
                shAIModifier = 0;
            
            // This is 2 * (DI + AI + counters + AI flag) + 6. For example, 4 DI, 0 AI and 4
            // counters give 2 * 8 + 6 = 22.
            shRet = (short) ((short)(this.mbtNumDIs+this.mbtNumAIs+this.mbtNumCnts) + shAIModifier);
            shRet = (short) ((short) (2 * shRet) + (short) XTXP_DDB_FIXED_DIM);
            return shRet;
        }
		/// <summary>
		/// The class property  which returns value of private field moModule object of class types IReadOnlyList<IXPModule>. 
		/// </summary>
        public IReadOnlyList<IXPModule> ExpModules
        {
            get
            {
                // This returns a fresh read-only wrapper on each call, over the live module list.
                return new ReadOnlyList<IXPModule>(moModules);
            }
           
        }
		/// <summary>
		/// The class property  which returns value of private field msXTIOMAP.
		/// </summary>
        public string XT_IO_Map
        {
            get { return msXTIOMAP;}
        }
		/// <summary>
		/// The class property  which returns value of private field msXTIOTYP.
		/// </summary>
        public string XT_IO_Typ
        {
            get { return msXTIOTYP;}
        }
		/// <summary>
		/// The class property  which returns value of private field msXTIOMOD.
		/// </summary>
        public string XT_IO_Mod
        {
            get { return msXTIOMOD; }
        }
		/// <summary>
		/// The method to returns an attribute basesd on attribute type.
		/// </summary>
		/// <param name="attType"></param>
		/// <returns></returns>
        public IAttribute GetAttribute(eXtXpAttribute attType)
        {
            return this.Profile.Attributes.GetItemByName(attType.ToString());
        }
		/// <summary>
		/// The class property  which returns value of private field mbtNumMods.
		/// </summary>
        public byte NumberOfModules
        {
            get { return mbtNumMods;}
        }
		/// <summary>
		/// The class property  which returns value of private field mbtNumCnts.
		/// </summary>
        public byte NumberOfCounters
        {
            get { return mbtNumCnts;}
        }
		/// <summary>
		/// The class property  which returns value of private field mbtNumDIs.
		/// </summary>
        public byte NumDIs
        {
            get { return mbtNumDIs;}
        }
		/// <summary>
		/// The class property  which returns value of private field mbtNumDOs.
		/// </summary>
        public byte NumDOs
        {
            get { return mbtNumDOs;}
        }
		/// <summary>
		/// The class property  which returns value of private field mbtNumAIs.
		/// </summary>
        public byte NumAIs
        {
            get {return mbtNumAIs;}
        }
		/// <summary>
		/// The class property  which returns value of private field mbtNumAOs.
		/// </summary>
        public byte NumAOs
        {
            get { return mbtNumAOs;}
        }
		/// <summary>
		/// Its is an overloaded method. which creats the modules based on specific row and columnn entries from configuration table and also assigns initial  value of private fields.
		/// </summary>
		/// <param name="rowIndex"></param>
		/// <param name="colIndex"></param>
        public void CreateModules(byte rowIndex, byte colIndex)
        {
            // The AI, AO, DI and DO totals are reset first, so calling it again on the same
            // object does not add onto the previous totals.
            this.mbtNumAIs = 0;
            this.mbtNumAOs = 0;
            this.mbtNumDIs = 0;
            this.mbtNumDOs = 0;
            this.moConfigurationElement = moConfigTab.LoadTabElement(rowIndex, colIndex);
            this.msXTIOMAP = this.moConfigurationElement.XTIOMAP;
            this.msXTIOTYP = this.moConfigurationElement.XTIOTYP;
            this.msXTIOMOD = this.moConfigurationElement.XTIOMOD;
            this.mbtNumMods = this.moConfigurationElement.NumberOfModules;
            this.mbtNumCnts = this.moConfigurationElement.NumberOfCounters;
            // The module list is replaced with a new one, so modules set by the earlier overload
            // are dropped.
            this.moModules = new System.Collections.Generic.List<IXPModule>(); 

            if (this.mbtNumMods > 0)
            {
                for (int i = 0; i <= (moConfigurationElement.Names.Length - 1);i++)
                {
                    string moduleID = moConfigurationElement.Names[i];
                    byte numAI = moConfigurationElement.NumAIs(moConfigurationElement.IOs[i]);
                    byte numAO = moConfigurationElement.NumAOs(moConfigurationElement.IOs[i]);
                    byte numDI = moConfigurationElement.NumDIs(moConfigurationElement.IOs[i]);
                    byte numDO = moConfigurationElement.NumDOs(moConfigurationElement.IOs[i]);
                    // msIndex is the starting point index for this module.
                    XPModule oModule = new XPModule( moduleID, msPath, numAI, numAO, numDI, numDO, this.msIndex);
                    // msIndex moves forward by this module's point count and is never reset, so a
                    // repeated call starts after the previous modules. For example, XP102 moves it
                    // forward by 8.
                    this.msIndex = this.msIndex + oModule.NumAIs + oModule.NumAOs + oModule.NumDIs + oModule.NumDOs;
                    moModules.Add(oModule);
                 }

                foreach (XPModule oModule in this.moModules)
                {
                    this.mbtNumAIs = (byte) (this.mbtNumAIs + oModule.NumAIs);
                    this.mbtNumAOs = (byte) (this.mbtNumAOs + oModule.NumAOs);
                    this.mbtNumDIs = (byte) (this.mbtNumDIs + oModule.NumDIs);
                    this.mbtNumDOs = (byte) (this.mbtNumDOs + oModule.NumDOs);
                }

                this.pCalculateCDBLength();
            }
        }
		/// <summary>
		/// This method will set/get first module id.
		/// </summary>
        public string FirstModuleID
        {
            get { return m_strFirstModuleID; }
            set { m_strFirstModuleID = value; }
        }
		/// <summary>
		/// This method will calculate the length of CDB.
		/// </summary>
        private void pCalculateCDBLength()
        {
            short shCDBModifier;
            short shAOModifier = 0;
            short shDIModifier = 0;
            short shDILWQDC = 0;
            short shDOModifier = 0;
            short shDOLWQE = 0;

            // The AO term is added once when at least one AO is present, in addition to the
            // per-point terms.
            if (this.mbtNumAOs > 0)
                shAOModifier = (short) DIM_CDB_XTXP_CDB_SIZE;
            if (this.mbtNumDIs > 0)
            {
                shDIModifier = (short) 1;
                shDILWQDC = (short) 1;
            }
            if (this.mbtNumDOs > 0)
            {
                shDOModifier = (short) 1;
                shDOLWQE = (short) 1;
            }
            // The length is 3 per AO, 2 per DO, 14 per AI, plus counters, plus 2 each when DI, AO
            // or DO are present, plus 25. For example, XP102 alone (6 AI, 2 AO) gives 6 + 84 + 2 +
            // 25 = 117.
            shCDBModifier = (short) ((short) (3 * this.mbtNumAOs) + 
                                     (short) (2 * this.mbtNumDOs) + 
                                     (short) (0x0E * this.mbtNumAIs) + 
                                     shDIModifier + 
                                     shDILWQDC + 
                                     this.mbtNumCnts + 
                                     shAOModifier + 
                                     shDOModifier + 
                                     shDOLWQE);

            // The length is stored in a byte, so a total above 255 wraps around; for example, 18
            // AIs alone already give 14 * 18 + 25 = 277.
            this.mshCDBLen = (byte)((short)XTXP_CDB_FIXED_DIM + shCDBModifier);
        }

        public void UpdateFwDimension()
        {
            // The hex stream is generated here for its effect on the object; the return value is
            // discarded.
            ICompilerFactory oFactory = FactoryRepository.GetFactory<ICompilerFactory>();
            IAppObjectCompiler appCompiler = oFactory.CreateAppObjectCompiler(this);
            appCompiler.GetHexStream(this);
        }
	}
	#endregion
}
