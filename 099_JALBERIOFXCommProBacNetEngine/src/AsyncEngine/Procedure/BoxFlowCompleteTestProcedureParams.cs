/*
 * Carries the inputs and shared state of one complete box flow test run: the device list, an
 * estimated time, per-device step counters and a progress percentage; only IsComplete and
 * ProgressValue can be changed after construction.
 */
using System;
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
    class BoxFlowCompleteTestProcedureParams : ProcedureParams
    {
        // A list of thje FX VMA devices in the network.
        private IList<IFxVMADeviceData> _fxVmaDevList;
        // Estimated complete test time in secs.
        private float _estimatedTestTime;
        // Step counters to manage step progress
        private Dictionary<String, int> _stepCounters;
        private bool _isComplete;
        // progress % value 
        private int _progressValue;

        public BoxFlowCompleteTestProcedureParams(IList<IFxVMADeviceData>       fxVmaDevs,
                                                  float                         time,
                                                  Dictionary<String, int>       stepCounters,
                                                  ref int                       progressValue)
        {
            _fxVmaDevList       = fxVmaDevs;
            // Stored in milliseconds, e.g. 90 seconds becomes 90000.
            _estimatedTestTime  = (time * 1000);
            // Kept by reference, so counters the procedure adds, increments or removes are seen by
            // whoever built this object.
            _stepCounters       = stepCounters;
            _isComplete         = false;
            // The ref argument is read once; later changes to ProgressValue stay in this object
            // and don't reach the caller's variable.
            _progressValue      = progressValue;
        }

        public float EstimatedTestTime
        {
            get { return _estimatedTestTime; }
        }

        public IList<IFxVMADeviceData> FxVmaDevs
        {
            get { return _fxVmaDevList; }
        }

        public Dictionary<String, int> StepCounters
        {
            get { return _stepCounters; }
        }

        public bool IsComplete
        {
            get { return _isComplete; }
            set { _isComplete = value; }
        }

        public int ProgressValue
        {
            get { return _progressValue; }
            set { _progressValue = value; }
        }
    }
}
