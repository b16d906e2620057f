using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Common;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Objects.XTXP
{
    /// <summary>
    /// Represents a XP output point type
    /// Consists of a single output.
    /// </summary>
    [Serializable]
    public class XPOutputPoint : XPPoint, IXPOutputPoint
    {
        #region constants
        /// <summary>
        /// Digital inputs use a 1-byte index. Analog inputs take the extended 2-byte index and so
        /// need 3 bytes.
        /// </summary>
        private const byte CDB_INPUTS_SIZE = 2;     //1 input, info (1) + index (1)
        private const byte CDB_INPUTS_SIZE_EXTD = 3;    //info (1) + index (2)
        #endregion

        #region Fields
        private Input moInput;
        private FWInfo oFWInfo;
        string mCompList;
        #endregion
        #region Constructors

        public XPOutputPoint(string name, ObjectItemList<IStandardAttribute> atts, string compList, eChannelType type, string modname)
            : base(name, modname, atts, JALBERIO.Common.Items.eDirection.Output, type)
		{
            this.mCompList = compList;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Input is null until this method runs. CDBoffset is narrowed to short.
        /// </summary>
        public void CreateInput(string aliasName, short pos, int CDBoffset)
        {
            // if no name is specified use default point name
            // alias is used if Links to I/Os are implemented
            if (aliasName == null)
                aliasName = this.Name;

            // build the fw info for this IO
            // fw attributes are always type 0
            // DB type 0 is CDB - input variable referenced with an Index
            if (this.mePointType == eChannelType.Analog)
                this.oFWInfo = new FWInfo(eFwDBType.CDB, CDB_INPUTS_SIZE_EXTD, pos);
            else
                this.oFWInfo = new FWInfo(eFwDBType.CDB, CDB_INPUTS_SIZE, pos);

            this.oFWInfo.SetOffset((short)CDBoffset);

            //NameMapBase for binding output maps me to the corresponding fw  input,
            this.moInput = new Input(aliasName, true, mCompList, false, oFWInfo,false);
        }
        #endregion

        #region IXPOutputPoint Members

        public IInput Input
        {
            get { return moInput; }
		}

		#endregion
	}
}
