/*
 * Base for factories that turn an AppObjectInfo into an application object. CreateObject runs a
 * fixed order of steps. First the subclass builds the bare object in CreateAppObject. Then
 * CreateProfile attaches a profile, an empty one by default. Finally CalculateCDBSize adds the
 * firmware sizes of the profile's inputs and attributes to the header size and stores the total in
 * the object's FwDimension. The size step must come last because the items exist only once the
 * profile is attached. The protected constants name the XML elements and attributes that
 * subclasses read from definition files.
 */
using System;
using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Objects.Items;
using JALBERIO.FX.Common;
using System.Drawing;

namespace JALBERIO.FX.Objects.Factories
{
    public abstract class ObjectFactory
    {
		#region XML TAGS SECTION
		protected const string XML_ELEM_OBJ_NAME = "Name";
        protected const string XML_ELEM_OBJ_FWID = "ID";
        protected const string XML_ELEM_OBJ_DESC = "Description";
        protected const string XML_ELEM_OBJ_CATEGORY = "Category";
        protected const string XML_ELEM_OBJ_RAM_USAGE = "RAMUsage";
        protected const string XML_ELEM_OBJ_BCK_USAGE = "BackupUsage";
        protected const string XML_ELEM_OBJ_BCK_RAM_USAGE = "BackupRAMUsage";
        /// <summary>
        /// XML_ELEM_OBJ_INPS and XML_ELEM_OBJ_INREFS hold the same element name, as do the two
        /// OutReferences constants, so either constant finds the same element.
        /// </summary>
        protected const string XML_ELEM_OBJ_INPS = "InReferences";
        protected const string XML_ELEM_OBJ_OUTS = "OutReferences";
        protected const string XML_ELEM_OBJ_INREFS = "InReferences";
        protected const string XML_ELEM_OBJ_OUTREFS = "OutReferences";
        protected const string XML_ELEM_OBJ_INTVALUES = "InternalValues";
        protected const string XML_ELEM_OBJ_INTVARIABLES = "InternalVariables";
        protected const string XML_ELEM_ATT_UNITS = "Units";
        protected const string XML_ELEM_ATT_TYPES = "Types";
		// tool only objects
        protected const string XML_ATT_TOOL_ONLY = "ToolOnly";
        protected const string XML_ATT_DEVICE_DEPENDENT = "DeviceDependent";
        protected const string XML_ATT_UNIT_DEPENDENT = "UnitDependent";
        protected const string XML_ATT_UNIT_DIFFERENTIAL = "Differential";
        protected const string XML_ATT_KEEP_FLOAT = "KeepFloatStandard";
        protected const string XML_ELEM_OBJ_ATTS = "Attributes";

        protected const string XML_ELEM_OBJ_OUTPUTS = "Outputs";
        protected const string XML_ELEM_OBJ_INPUTS = "Inputs";
		protected const string XML_ATT_OUT_DISPLAYABLE = "IsDisplayable";
		protected const string XML_ELEM_INP_MANDATORY = "Mandatory";
		protected const string XML_ELEM_INP_SNVT_LIST = "SNVTCompatibilityList";
		protected const string XML_ATT_INP_IS_EXTENDED = "IsExtended";
		protected const string XML_ELEM_ITEM_VISIBLE = "Visible";
		protected const string XML_ELEM_ITEM_CDB_POS = "CDBOrderinPosition";
		protected const string XML_ELEM_ITEM_SNVT_ID = "SNVTType";
		protected const string XML_ELEM_ITEM_SNVT = "SNVT";
		protected const string XML_ATT_INP_TYPE_DEPENDENT = "TypeDependent";
        protected const string XML_ELEM_OUT_DDB_POS = "DDBOrderinPosition";
        protected const string XML_ELEM_OUT_SHARING_OFFSET = "SharingOffset";
		protected const string XML_ELEM_OUT_SDB_POS = "SDBOrderinPosition";
		protected const string XML_ELEM_OUT_ADB_POS = "ADBOrderinPosition";
		protected const string XML_ATT_OUT_DISP_WRITABLE = "DisplayWritable";
		protected const string XML_ATT_OUT_POWER_SAVED = "IsPowerSaved";
		protected const string XML_ATT_OUT_TYPE_DEPENDENT = "TypeDependent";

		
		protected const string XML_ELEM_FIELDS = "Fields";
		protected const string XML_ELEM_ATT_MIN = "Min";
		protected const string XML_ELEM_ATT_MAX = "Max";
        protected const string XML_ELEM_ATT_DEF_VALUES = "DefaultValues";
        protected const string XML_ELEM_ATT_MIN_VALUES = "MinValues";
        protected const string XML_ELEM_ATT_MAX_VALUES = "MaxValues";
        protected const string XML_ATT_KEEP_FLOAT_STANDARD = "KeepFloatStandard";

		/// <summary>
		/// The two default-value names differ only in the case of one letter; XML element names are
		/// case sensitive, so each matches a different element.
		/// </summary>
		protected const string XML_ELEM_ATT_DEFAULT_VALUE = "DefaultValue";
		protected const string XML_ELEM_ATT_DEFAULT_VALUE_1 = "Defaultvalue";
		protected const string XML_ELEM_VALUE = "Value";

        protected const string PLC_PARTIAL_RESULT_NAME = "PartialResult";

		protected const string XML_ELEM_OBJ_USERNAME = "UserName";
		protected const string XML_ELEM_OBJ_KEY = "Key";
		#endregion
		#region Constants
		protected const Int32 FIRST_INP_OFFSET = 3;
		protected const byte OBJ_ITEM_SIZE = 2;
		/// <summary>
		/// Evaluates to 3.
		/// </summary>
		protected const byte EXTENDED_OBJ_ITEM_SIZE = OBJ_ITEM_SIZE + 1;
		#endregion

		#region Internal constants
		// Input Object key prefix
		private const string OBJ_INP_KEY_PREFIX  = "\\RIN\\";
		// Output Object key prefix
		private const string OBJ_OUT_KEY_PREFIX  = "\\ROU\\";
		#endregion
		#region Private fields
		// Variable specifying the path of the object folders
		protected string msPath;
		#endregion

		#region Constructor		
		public ObjectFactory(string path)
		{
			msPath = path;
		}
		#endregion

		#region Public/internal methods
		/// <summary>
		/// Subclasses shape the result by overriding CreateAppObject, which is required, and
		/// optionally the two virtual steps. The returned object already carries its profile and
		/// CDB size.
		/// </summary>
		public IAppObject CreateObject(AppObjectInfo objInfo)
		{
			IAppObject appObj = CreateAppObject(objInfo);
			CreateProfile(appObj, objInfo);
			CalculateCDBSize(appObj);
			return appObj;
		}
		#endregion

		#region Protected methods

		/// <summary>
		/// Example: a 3-byte header plus two inputs of size 2 and one attribute of size 4 gives CDB
		/// = 9. Every input must have FWInfo, while attributes without FWInfo add nothing.
		/// obj.FwDimension must not be null, because the total is written into it.
		/// </summary>
		protected virtual void CalculateCDBSize(IAppObject obj)
		{
		    int nSize = NativeObject.CDBHeaderSize();
		    if (obj.Inputs != null)
		    {
		        foreach (IInput inp in obj.Inputs)
		        {
		            nSize += inp.FWInfo.Size;
		        }
		    }
		    if (obj.Attributes != null)
		    {
		        foreach (IAttribute att in obj.Attributes)
		        {
		            if (att.FWInfo != null)
		                nSize += att.FWInfo.Size;
		        }
		    }
		    obj.FwDimension.CDB = nSize;
		}

		/// <summary>
		/// The object must derive from AppObject. The default attaches a new, empty profile; an
		/// override can attach a filled one instead.
		/// </summary>
		protected virtual void CreateProfile(IAppObject appObj, AppObjectInfo objInfo)
		{
			// Create profile
            (appObj as AppObject).AttachProfile(new ObjectProfile());
		}
		#endregion

		#region Abstract methods
        protected abstract IAppObject CreateAppObject(AppObjectInfo objInfo);
		#endregion

		#region internal methods
        /// <summary>
        /// Builds input and output keys the same way as AppObject.ResetAllInnerKeys but leaves
        /// attribute keys untouched. The foreach casts require every input to be an Input and every
        /// output an Output.
        /// </summary>
        internal static void SetObjectItemKeys(IAppObject appObj)
        {
            // Set inputs keys
            if (appObj.Inputs != null)
            {
                foreach (Input inp in appObj.Inputs)
                {
                    inp.Key = appObj.Key + OBJ_INP_KEY_PREFIX  + inp.Name;
                }
            }
            // Set outputs keys
            if (appObj.Outputs != null)
            {
                foreach (Output outp in appObj.Outputs)
                {
                    outp.Key = appObj.Key + OBJ_OUT_KEY_PREFIX + outp.Name;
                }
            }
        }
		#endregion
    }
}
