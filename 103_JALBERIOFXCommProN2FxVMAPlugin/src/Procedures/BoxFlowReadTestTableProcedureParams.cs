/*
 * Carries the inputs of a test-table read procedure: the devices to handle, a separate list of
 * devices that did not start, a default settling time and a list of error messages. All four are
 * stored as given and exposed through getters. The lists are held by reference, so items a
 * procedure adds to them are visible to the code that created this object.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.CommPro.Device.VMA;
using System.Resources;


namespace JALBERIO.FxCommProN2.FxVMAPlugin.Procedures
{
    class BoxFlowReadTestTableProcedureParams : ProcedureParams
    {
        private IList<IFxVMADeviceData> _fxVmaDevList;
        private IList<IFxVMADeviceData> _KOfxVmaDevList;
        private int _settlingTimeDefault;
        private IList<ErrorMessage> _errorMessages;

        public BoxFlowReadTestTableProcedureParams(IList<IFxVMADeviceData> fxVmaDevs, IList<IFxVMADeviceData> _KOfxVmaDevList,
            int settlingTimeDefault, IList<ErrorMessage> errorMessages)
        {
            _fxVmaDevList = fxVmaDevs;
            // The constructor parameter shares the field's name, so this. is needed to assign the
            // field and not the parameter.
            this._KOfxVmaDevList = _KOfxVmaDevList;
            _settlingTimeDefault = settlingTimeDefault;
            _errorMessages = errorMessages;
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
