/*
 * Holds the FX/VMA devices whose last test results are read; BoxFlowReadLastTestResultProcedure
 * takes it from e.Argument and reads only those marked ToBeTested.
 */
using System.Collections.Generic;
using JALBERIO.CommPro.VMA;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProBacNet.Engine.FxVMA;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    class BoxFlowReadLastTestResultProcedureParams : ProcedureParams
    {
        // A list of the FX VMA devices in the network that need to be test.
        private IList<IFxVMADeviceData> _fxVmaDevList;

        public BoxFlowReadLastTestResultProcedureParams(IList<IFxVMADeviceData> fxVmaDevs)
        {
            // The list is kept, not copied, so later changes by its owner are seen here.
            _fxVmaDevList = fxVmaDevs;
        }

        public IList<IFxVMADeviceData> FxVmaDevs
        {
            get { return _fxVmaDevList; }
        }
    }
}
