using System.Collections.Generic;
using JALBERIO.CommPro.VMA;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.Utilities;
using JALBERIO.Common.Items;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Carries the devices to test, the devices that failed initial set-up, the default settling
    /// time and a shared list for error messages.
    /// </summary>
    class BoxFlowReadTestTableProcedureParams : ProcedureParams
    {
        // A list of the FX VMA devices in the network that need to be test.
        private IList<IFxVMADeviceData>             _fxVmaDevList;
        // A list of the FX VMA devices in the network with problem during initial set up.
        private IList<IFxVMADeviceData>             _KOfxVmaDevList;
        // A list of error messages during test.
        private IList<ErrorMessage>                 _errorMessages;
        // Settling time default
        private int                                 _settlingTimeDefault;

        public BoxFlowReadTestTableProcedureParams(IList<IFxVMADeviceData>  fxVmaDevs,
                                                   IList<IFxVMADeviceData>  _KOfxVmaDevList,
                                                   int                      settlingTimeDefault,
                                                   IList<ErrorMessage>      errorMessages)
        {
            _fxVmaDevList           = fxVmaDevs;
            // this. is needed because the parameter has the same name as the field.
            this._KOfxVmaDevList    = _KOfxVmaDevList;
            _settlingTimeDefault    = settlingTimeDefault;
            _errorMessages          = errorMessages;
        }

        public IList<IFxVMADeviceData> FxVmaDevs
        {
            get { return _fxVmaDevList; }
        }

        public IList<IFxVMADeviceData> FxVmaDevsNotStarted
        {
            get { return _KOfxVmaDevList; }
        }

        public int SettlingTimeDefault
        {
            get { return _settlingTimeDefault; }
        }

        public IList<ErrorMessage> ErrorMessages
        {
            get { return _errorMessages; }
        }
    }
}
