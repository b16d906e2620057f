using System.Collections.Generic;
using JALBERIO.CommPro.VMA;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Items;
using System.Windows.Forms;
using JALBERIO.Common.Items.Exceptions;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.BACnetStack.EF.Core.Items.Types;
using JALBERIO.BACnetStack.EF.Core.Items;
using JALBERIO.BACnetStack.EF.Core.Services;
using JALBERIO.BACnetStack.EF.Core.Items.Properties;
using JALBERIO.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProBacNet.Engine.FxVMA;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Carries the devices whose last stored test results should be read.
    /// </summary>
    class BoxFlowReadLastTestResultProcedureParams : ProcedureParams
    {
        // A list of the FX VMA devices in the network that need to be test.
        private IList<IFxVMADeviceData> _fxVmaDevList;

        public BoxFlowReadLastTestResultProcedureParams(IList<IFxVMADeviceData> fxVmaDevs)
        {
            _fxVmaDevList = fxVmaDevs;
        }

        public IList<IFxVMADeviceData> FxVmaDevs
        {
            get { return _fxVmaDevList; }
        }
    }
}
