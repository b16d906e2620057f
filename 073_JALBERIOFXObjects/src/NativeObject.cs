/*
 * Concrete application object carrying a firmware ID; it counts as visible on the canvas from
 * construction. It supplies the CDB header size that ObjectFactory.CalculateCDBSize starts from
 * and reports whether mandatory inputs are left unconnected. Its Export returns null. Each
 * instance also owns a freshly created FwDimension, exposed as VariableFwDimension, which is
 * separate from the FwDimension passed to the constructor.
 */
using System;
using System.Drawing;
using System.Runtime.Serialization.Formatters.Binary;

using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Macro;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Objects
{
    [Serializable]
    public class NativeObject : AppObject, INativeObject, INativeObjectExt
    {
        #region Internal constants
        // Dimension of the CDB Object size
        protected const int DIM_CDB_OBJ_SIZE = 1;
        // Dimension of the CDB Object ID 
        protected const int DIM_CDB_OBJ_ID = 2;
        // Total bytes of the CDB header
        protected const int DIM_CDB_OBJ_HEADER = DIM_CDB_OBJ_SIZE + DIM_CDB_OBJ_ID;
        #endregion
        #region Private fields
        // Firmware ID of the object
        private short mshFwID = 0;
        #endregion
        
        #region Constructor/Destructor
        /// <summary>
        /// Chains with a null SwID and category and FwID 0; the icon and firmware dimension end up
        /// null as well.
        /// </summary>
        public NativeObject() : this("", "", null, null, 0)
        {
            
        }
        public NativeObject(string name, 
                            string description, 
                            string swID, 
                            string category, 
                            short fwID) : this(name, description, null, swID, category, fwID) { }

        public NativeObject(string name,
                            string description,
                            Icon icon,
                            string swID,
                            string category,
                            short fwID) : this(name, description, icon, swID, category, null, fwID) { }

        /// <summary>
        /// Initialized before any constructor body runs, so every instance gets its own FwDimension
        /// here; nothing in this class replaces it.
        /// </summary>
        protected IFwDimension m_variableFwDimension = new FwDimension();
        /// <summary>
        /// Takes the icon as the third argument and passes it on in AppObject's order.
        /// </summary>
        public NativeObject(string Name,
                    string Description,
                    Icon Icon,
                    string SwID,
                    string Category,
                    IFwDimension FwDimension,
                    short FwID)
            : base(Name, Description, 
                            SwID, Category, Icon, FwDimension)
        {
            mshFwID = FwID;
            m_IsVisibleOnCanvas = true;
        }
        #endregion

        #region - variables / properties -
        // Variables-Declarations
        protected bool m_IsVisibleOnCanvas;
        #region INativeObject Interface
        public IFwDimension VariableFwDimension
        { get {return m_variableFwDimension;}}
        #endregion
        #region INativeObject Interface
        public short FwID
        {get {return mshFwID;}}
        #endregion
        #region INativeObject Interface
        public bool IsVisible
        { get {return m_IsVisibleOnCanvas;}}
        #endregion
        #endregion - variables / properties -

        #region Internal methods

        /// <summary>
        /// Static, so a factory can start its size sum before any item sizes are known; the value
        /// is 3.
        /// </summary>
        public static int CDBHeaderSize()
        {
            return DIM_CDB_OBJ_HEADER;
        }


        #endregion
        
        #region AppObject Members
        /// <summary>
        /// Returns true when at least one mandatory input is not externally connected, despite the
        /// name.
        /// </summary>
        public override bool MandatoryConnected()
        {
            // Example: mandatory inputs A (connected) and B (not connected) give true, while no
            // profile, no inputs or no mandatory inputs give false. The loop does not stop at the
            // first hit, so every mandatory input's state is read.
            bool ret = false;
            if (Inputs != null)
            {
                foreach (IInput inp in Inputs)
                {
                    if (inp.IsMandatory)
                    {
                        // Inputs of the VB object builder are connection items of VB 050; a native
                        // object's input has no internal targets, so IsConnected tells the same.
                        IConnectionItem ci = inp as IConnectionItem;
                        if ((ci != null ? ci.ExternalConnected : inp.IsConnected) == false)
                        {
                            ret = true;
                        }
                    }
                }
            }
            return ret;
        }
        #endregion
        public override string Export()
        {
            return null;
        }
    }
}
