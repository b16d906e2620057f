using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.FX.Common;
using JALBERIO.FX.Compilers;
using JALBERIO.FX.Compilers.Objetcs;
using JALBERIO.FX.Common.Database;
using JALBERIO.FX.Compilers.Translators;
using JALBERIO.FX.Compilers.Displays;

using JALBERIO.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Types;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;

using IDBTable			= JALBERIO.Common.Application.Compiler.IDBTable;
using IDBArea			= JALBERIO.Common.Application.Compiler.IDBArea;

using IAppObject		= JALBERIO.Common.Objects.IAppObject;
using INetworkItem		= JALBERIO.Common.Items.INetworkItem;
using IApplicationItem	= JALBERIO.Common.Items.IApplicationItem;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers
{
    /// <summary>
    /// Hands out application compilers and caches one object compiler per object type, so repeated
    /// lookups share one instance.
    /// </summary>
    public class CompilerFactory : ICompilerFactory
    {
        private Dictionary<string, ObjectCompiler> m_CompilerPool;

        #region constructor
        
        public CompilerFactory()
        {
            m_CompilerPool = new Dictionary<string, ObjectCompiler>();
        }

        #endregion constructor
        #region ICompilerFactory Members

        //NOTE: We are going the design with Translators and BaseCompiler since we want to keep the inheritance
        //between the CDB intermediate and distributed compilation although CDB translation is done inside the server
        //Thus we are differentiating from the Translator (server side) and Compiler (client side)
        public IApplicationCompiler CreateCompiler(IApplication oApplication)
        {
            return new Compiler(oApplication);
        }

        public IApplicationCompiler CreateCompiler(eCDBApplicationFormat forcedFormat,IApplication oApplication)
        {
            return new Compiler(forcedFormat,oApplication);
        }

        public IApplicationCompiler CreatePartialCompiler(IApplication oApplication)
        {
            return new PartialCompiler(oApplication);
        }

        public ICompilingDictionary CreateCompilingDictionary(IApplication oApplication,bool bIsSlave)
        {
            return new ReferenceDictionary(oApplication,bIsSlave);
        }

        public IAppObjectCompiler CreateAppObjectCompiler(IAppObject oAppObj)
        {
            return GetCompiler(oAppObj, null);
        }

        /// <summary>
        /// The first call for a type creates and pools the compiler. For a macro, the objTranslator
        /// passed on that first call is the one kept, and later calls for macros get that same
        /// instance whatever translator they pass.
        /// </summary>
        internal ObjectCompiler GetCompiler(IAppObject Obj, ObjectsTranslator objTranslator )
        {
            ObjectCompiler oCompiler = null;
            // Object types are grouped by upper-cased SwID, and every unlisted type shares the
            // "NATIVE" key.
            string strObjectType = GetObjectId(Obj.SwID);
            m_CompilerPool.TryGetValue(strObjectType, out oCompiler);
            

            if (oCompiler == null)
            {
                switch (strObjectType)
                {
                    case "O_XT9100_ID":
                        oCompiler = new XTXPObjectCompiler();
                        break;

                    case "O_PLC_ID":
                        oCompiler = new PLCObjectCompiler();
                        break;
                    case "O_MACRO":
                        oCompiler = new MacroObjectCompiler(objTranslator);
                        break;
                    case "O_GATEWAY_ID":
                        oCompiler = new GatewayObjectCompiler();
                        break;
                    case "O_NRMSENS_ID":
                        oCompiler = new RoomSensorObjectCompiler();
                        break;
                    default:
                        oCompiler = new NativeObjectCompiler();
                        break;
                }
                // Add cannot hit a duplicate here, because this branch runs only when the key was
                // not found above.
                m_CompilerPool.Add(strObjectType, oCompiler);
            }
            return oCompiler;
        }

        private string GetObjectId(string swId)
        {
            // ToUpper makes the match case-insensitive; a null SwID throws here.
            string strObjectType = swId.ToUpper();

            switch (strObjectType)
            {
                case "O_XT9100_ID":
                case "O_PLC_ID":
                case "O_MACRO":
                case "O_GATEWAY_ID":
                case "O_NRMSENS_ID":
                    return strObjectType;
            }

            // Every unlisted type maps to one key, so all of them share a single
            // NativeObjectCompiler.
            return "NATIVE";
        }

        #endregion ICompilerFactory Members
    }

    /// <summary>
    /// Base for format-specific translators. The constructor assigns execution order and network
    /// indexes on the application objects themselves, then builds the database and the table
    /// translators.
    /// </summary>
    public abstract class Translator
    {
        //Info to write in the header - Will be applicable all along the translation
        protected IApplication m_application = null;
        protected IDeviceApplication m_MainDeviceApplication = null;
        protected FwDatabase m_fwDb;
        protected Dictionary<eDBTable, TableTranslator> m_TableTranslators; //Contains all the tables Translators
        protected ICompilingDictionary m_CompilingDictionary = null;


        protected string m_programID = null;
        protected string m_applicationID = null;
        protected string m_customerID = null;
        protected string m_familyID = null;
        protected bool m_IsSlave;

        public Translator(IApplication app, IDeviceApplication devApp, bool isSlave)
        {
            m_application = app;
            m_MainDeviceApplication = devApp;

            // Copies the header identifiers now; ForceApplicationID and ForceCustomerID can
            // replace them before translation.
            m_familyID = devApp.Device.FamilyId;

            m_applicationID = m_application.Header.GUUID;
            m_programID = GetProgramID();

            m_customerID = "0";

            short startExecOrder = 0;
            // Execution order has to be assigned before references and the database are built, so
            // that later steps see the final orders.
            SetObjectsExecOrder(m_MainDeviceApplication.AppObjects.GetOrderdList(),ref startExecOrder);

            GenerateReferences(isSlave);

            // m_fwDb must exist before AddTranslators, because each table translator is given this
            // database.
            m_fwDb = DatabaseFactory.CreateDatabase(app, devApp, isSlave);

            m_TableTranslators = new Dictionary<eDBTable, TableTranslator>();

            // Set before AddTranslators, because NVTranslator reads m_IsSlave.
            m_IsSlave = isSlave;
            AddTranslators();
        }

        public Translator(IApplication app, IDeviceApplication devApp, bool isSlave, eCDBApplicationFormat forcedFormat)
            : this(app,devApp,isSlave)
        {
            // The chained constructor has already built the table translators around the database
            // from the three-argument overload. After replacing m_fwDb here, the translators are
            // rebuilt so they use the same database that GetResult returns.
            m_fwDb = (FwDatabase)DatabaseFactory.CreateDatabase(forcedFormat);
            m_TableTranslators.Clear();
            AddTranslators();
        }

        public void ForceApplicationID(string guuid)
        {
            m_applicationID = guuid;
        }

        internal void ForceCustomerID(string customerId)
        {
            m_customerID = customerId;
        }

        /// <summary>
        /// Provides access to the fwDataBase generated by the translator
        /// Public version should be work in completely distributed and standalone cases, in case of intermediate we need
        /// to create the intermediate filter with this database
        /// </summary>
        /// <returns></returns>
        public FwDatabase GetResult()
        {
            return m_fwDb;
        }

        /// <summary>
        /// Method to Compute Headers, here we could compute specific things for every kind of translation
        /// </summary>
        protected abstract void ComputeHeader();

        /// <summary>
        /// Method to perform all the translation
        /// </summary>
        public abstract void TranslateAll();

        #region TranslateMethods

        /// <summary>
        /// Method to create the Table with N2 information for the translation
        /// </summary>
        public virtual void TranslateN2()
        {
            DBTable table = pExecuteTranslation(eDBTable.N2, m_application);
            SetTableInDatabase(table);
        }

        /// <summary>
        /// Method to create the Table with LON information for the translation
        /// </summary>
        public void TranslateLON()
        {
            DBTable table = pExecuteTranslation(eDBTable.E_DB_LONIDTABLE, m_application);

            SetTableInDatabase(table);
        }

        /// <summary>
        /// Method to create all the tables related with Control Logic (OLC)
        /// </summary>
        public virtual void TranslateControlLogic()
        {
		    // Translation of Control Program Variables
		    DBTable table = pExecuteTranslation(eDBTable.E_DB_ITEMS, m_MainDeviceApplication);

		    SetTableInDatabase(table);

            // Translation of Compilable Items References
            table = pExecuteTranslation(eDBTable.E_DB_REFERENCESTABLE, m_MainDeviceApplication);

            SetTableInDatabase(table);

            // Translation of Objects
            table = pExecuteTranslation(eDBTable.E_DB_OBJECTSTABLE, m_MainDeviceApplication);
            SetTableInDatabase(table);

            // Translation of Control Program Variables Values
		    table = pExecuteTranslation(eDBTable.E_DB_CPVALUESTABLE, m_MainDeviceApplication);

		    SetTableInDatabase(table);
        }

        #endregion TranslateMethods

        #region TranslateModifiedMethods

        /// <summary>
        /// Method to create the Table with all the references between compilable Items
        /// </summary>
        protected virtual void GenerateReferences(bool isSlave)
        {
            // Indexes are numbered before the reference dictionary is built, so it can see the
            // final ExportIndex values.
            SetNetworkItemsIndexes();
            SetCompilableItemReferences(isSlave);
        }

        private void SetCompilableItemReferences(bool isSlave)
        {
            m_CompilingDictionary = new ReferenceDictionary(m_application,isSlave);
        }

        #endregion //TranslateModifiedMethods

        protected virtual void AddTranslators()
        {
            //Communication Translation
            m_TableTranslators.Add(eDBTable.N2, new N2Translator(m_fwDb, eDBTable.N2));
            m_TableTranslators.Add(eDBTable.E_DB_LONIDTABLE, new LONTranslator(m_fwDb));

            //Objects Translation
            m_TableTranslators.Add(eDBTable.E_DB_OBJECTSTABLE, new ObjectsTranslator(m_fwDb));

            //Control Programm Translation
            m_TableTranslators.Add(eDBTable.E_DB_ITEMS, new NVTranslator(m_fwDb,m_IsSlave));
            m_TableTranslators.Add(eDBTable.E_DB_REFERENCESTABLE, new CPTranslator(m_fwDb));
            m_TableTranslators.Add(eDBTable.E_DB_CPVALUESTABLE, new CPValuesTranslator(m_fwDb));
        }

        /// <summary>
        /// Sets an Area in the fwDatabase (usually already formatted)
        /// </summary>
        /// <param name="area"></param>
        protected void SetAreaInDatabase(DBArea area)
        {
            // A null area is skipped; tables are passed on without this check.
            if (area != null)
                m_fwDb.SetArea(area);
        }

        /// <summary>
        /// Sets/Adds a table in the fwDatabase (usually already formatted)
        /// </summary>
        /// <param name="table"></param>
        protected void SetTableInDatabase(DBTable table)
        {
            m_fwDb.SetTable(table);
        }

        #region public helper methods

        public ushort GetProfileCheck()
        {
            return pGetProfileCheck(m_application.NetworkProfile);
        }

        #endregion public helper methods

        #region private helper methods

        /// <summary>
        /// Numbers the ExportIndex of the volatile items and of the permanent items, each list starting from 0
        /// </summary>
        private void SetNetworkItemsIndexes()
        {
            short i = 0;

            // Volatile and permanent items each count from 0 and follow enumeration order; a short
            // counter wraps past 32767 items.
            foreach (INetworkItem oNetItem in m_application.NetworkProfile.VolatilesItems)
            {
                oNetItem.ExportIndex = i++;
            }
            i = 0;
            foreach (INetworkItem oNetItem in m_application.NetworkProfile.PermanentItems)
            {
                oNetItem.ExportIndex = i++;
            }
        }

        /// <summary>
        /// Checksum over the counts, name characters 0, 2, 3, 7 and 8, and type ids, kept modulo
        /// 65536 after each addition. Example: one volatile item "AB" of type 5 with no permanent
        /// items gives 1+65+5 = 71, since a missing character counts as 0.
        /// </summary>
        private ushort pGetProfileCheck(INetworkProfile oProfile)
        {
            int iCheck;
            string strItemName = "";

            iCheck = oProfile.VolatilesItems.Count;

            foreach (IItem oObject in oProfile.VolatilesItems)
            {
                strItemName = oObject.Name;
                iCheck += pGetAsciiCode(strItemName, 0);
                // Reducing after each addition keeps the int from overflowing and the sum within
                // ushort range.
                iCheck %= 65536;
                iCheck += pGetAsciiCode(strItemName, 2);
                iCheck %= 65536;
                iCheck += pGetAsciiCode(strItemName, 3);
                iCheck %= 65536;
                iCheck += pGetAsciiCode(strItemName, 7);
                iCheck %= 65536;
                iCheck += pGetAsciiCode(strItemName, 8);
                iCheck %= 65536;
                iCheck += oObject.Type.NumericID;
                iCheck %= 65536;
            }

            iCheck += oProfile.PermanentItems.Count;
            iCheck %= 65536;

            foreach (IItem oObject in oProfile.PermanentItems)
            {
                strItemName = oObject.Name;
                iCheck += pGetAsciiCode(strItemName, 0);
                iCheck %= 65536;
                iCheck += pGetAsciiCode(strItemName, 2);
                iCheck %= 65536;
                iCheck += pGetAsciiCode(strItemName, 3);
                iCheck %= 65536;
                iCheck += pGetAsciiCode(strItemName, 7);
                iCheck %= 65536;
                iCheck += pGetAsciiCode(strItemName, 8);
                iCheck %= 65536;
                iCheck += oObject.Type.NumericID;
                iCheck %= 65536;
            }

            return (ushort)iCheck;
        }

        private int pGetAsciiCode(string s, int n)
        {
            int asciiCode = 0;

            // An index past the end of the name counts as 0, so short names are valid input.
            if (n < s.Length)
            {
                char[] charArray = s.ToCharArray();
                asciiCode = charArray[n];
            }

            return asciiCode;
        }

        private string GetProgramID()
        {
            // The default is sixteen hex zeros, used when there is no LON profile.
            long progID = 0;
            string programID = progID.ToString("X16");

            ILONProfile oProfile = m_application.NetworkProfile.GetProtocolProfile(eProtocolProfiles.LON) as ILONProfile;
            if (oProfile != null)
            {
                // When a LON profile exists, its ProgramID uses ToString formatting rather than
                // the X16 default above.
                programID = oProfile.ProgramID.ToString();
            }

            return programID;
        }

        /// <summary>
        /// Execute the associated translator
        /// </summary>
        /// <param name="table"></param>
        /// <param name="source"></param>
        /// <returns></returns>
        private DBTable pExecuteTranslation(eDBTable table, object source) //object is the Application or a DeviceApplication
        {
            TableTranslator translator = null;
            DBTable tableTranslated = null;

            m_TableTranslators.TryGetValue(table, out translator);

            if (translator != null)
            {
                tableTranslated = (DBTable)translator.Translate(source);
            }
            else
            {
                //Error - Problem with translators
                throw new Exception("Not found translator '" + EnumStringConverter.EnumToString<eDBTable>(table) + "'");
            }

            return tableTranslated;
        }

        /// <summary>
        /// Numbers objects depth-first across nested macros, using one shared counter. Example: A,
        /// Macro(B, C), D gives A=0, macro=-1, B=1, C=2, D=3.
        /// </summary>
        private void SetObjectsExecOrder(IEnumerable<IAppObject> objs, ref short startExecOrder)
        {
            if (objs != null)
            {
                foreach (IAppObject obj in objs)
                {
                    if (obj is IMacroObject)
                    {
                        IMacroObject macro = (IMacroObject)obj;

                        //assign invalid execution order, in order not to run the macro itself
                        obj.ExecOrder = (-1);

                        //assign the execution orders only to internal objects
                        SetObjectsExecOrder((macro.AppObjects as IAppObjects).GetOrderdList(), ref startExecOrder);
                    }
                    else
                    {
                        obj.ExecOrder = startExecOrder++;
                    }
                }
            }
        }

        #endregion private helper methods //

    }
}
