using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Objects.XTXP
{
    /// <summary>
    /// Represents a XP input point type
    /// Note: In Foundation, fwlib object has one input that is a copy of the output from
    /// the FP region.
    /// </summary>
    [Serializable]
    public class XPInputPoint : XPPoint, IXPInputPoint
    {
        #region Fields

        private Output m_Output;
        private string m_TypeID;
        private IType m_VarType;
        private FWInfo m_FWInfo;
        #endregion

        #region Constructors

        /// <summary>
        /// The type ID is only resolved in CreateOutput, so a bad ID fails there and not at
        /// construction time.
        /// </summary>
        public XPInputPoint(string name, ObjectItemList<IStandardAttribute> atts, string typeID, eChannelType type, string modname)
            : base(name, modname, atts, JALBERIO.Common.Items.eDirection.Input, type)
		{
			this.m_TypeID = typeID;
		}
        #endregion

        #region Methods
        
        /// <summary>
        /// Output is null until this method runs, and each call replaces the previous output.
        /// </summary>
        public void CreateOutput(string aliasName, short pos,int DDBoffset)
        {
            // if no name is specified use default point name
            // alias is used if Links to I/Os are implemented
            if (aliasName == null)
                aliasName = this.Name;

            // make OUtput corresponding to this Input
            this.m_VarType = TypeBuilder.GetInstance().Build(m_TypeID);

            // create fw info 
            // added byte cast because enum mbt has byte as the underlying type
            // DB type 1 is DDB, byte length
            this.m_FWInfo = new FWInfo(eFwDBType.DDB, (byte)this.m_VarType.Length, pos);
            // DDBoffset is narrowed to short, so an offset above 32767 wraps around.
            this.m_FWInfo.SetOffset((short)DDBoffset);


            // The output depends on the object and is not user defined. Its DB length follows the
            // size of the built type.
            this.m_Output = new Output(
                aliasName,
                m_VarType,
                true,
                m_FWInfo,
				false, false, true);
        }
        #endregion

        #region IXPInputPoint Members

        public IOutput Output
        {
            get { return m_Output; }
        }

		#endregion
	}
}
