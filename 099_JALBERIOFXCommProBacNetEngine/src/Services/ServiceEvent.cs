/*
 * Event data for engine services. ServiceEventArgs carries a service type, controllers in a list
 * it owns, a settable error code and the base OperationStatus. ExploreProfileArgs fixes the type
 * to eExploredProfile and adds the explore report. FxCustomServiceArgs takes its controller from
 * the custom item's owner chain. ServiceProgressEventArgs reports a progress state and value and
 * derives straight from EventArgs.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Services
{
    [Serializable]
    public class ServiceEventArgs : EngineEventArgs
    {
        List<IController> _controllerList;
        Int32 _errorCode;
        /// <summary>
        /// The eTimeSynch default is always replaced, because both constructors assign the type.
        /// </summary>
        ServiceType _type = ServiceType.eTimeSynch;

        public ServiceEventArgs(ServiceType type, IController c, OperationStatus operationStatus)
            : base(operationStatus)
        {
            // A single controller is wrapped in a one-element list, so Controller and Controllers
            // work for both constructors.
            _controllerList = new List<IController>();
            _controllerList.Add(c);

            _type = type;
        }

        public ServiceEventArgs(ServiceType type, IList<IController> cList, OperationStatus operationStatus)
            : base(operationStatus)
        {
            // Copies the given list. Later changes to the caller's list are not seen here.
            _controllerList = new List<IController>(cList);

            _type = type;
        }

        public IController Controller
        {
            get
            {
                // Returns the first entry. It throws ArgumentOutOfRangeException when the args
                // were built from an empty list.
                return _controllerList[0];
            }
        }

        public IList<IController> Controllers
        {
            get
            {
                // Returns the internal list itself, so a handler that changes it affects the
                // handlers after it.
                return _controllerList;
            }
        }

        public ServiceType type
        {
            get
            {
                return _type;
            }
        }

        /// <summary>
        /// No constructor sets this, so it reads 0 until someone assigns it.
        /// </summary>
        public Int32 ErrorCode
        {
            get
            {
                return _errorCode;
            }
            set
            {
                _errorCode = value;
            }
        }
    }

    public class ExploreProfileArgs : ServiceEventArgs
    {
        ExploreProfileReport _exploreProfileReport;

        public ExploreProfileArgs(ExploreProfileReport epr, IController obj, OperationStatus operationStatus)
            : base(ServiceType.eExploredProfile, obj, operationStatus)
        {
            _exploreProfileReport = epr;
        }

        public ExploreProfileArgs(ExploreProfileReport epr, IList<IController> controllerList, OperationStatus operationStatus)
            : base(ServiceType.eExploredProfile, controllerList, operationStatus)
        {
            _exploreProfileReport = epr;
        }

        public ExploreProfileReport ExploreProfileReport
        {
            get
            {
                return _exploreProfileReport;
            }
        }
    }

    public class FxCustomServiceArgs : ServiceEventArgs
    {
        IFxCustomItem _fxcustomItem;

        public FxCustomServiceArgs(IFxCustomItem fxcustomItem, ServiceType type, OperationStatus operationStatus)
            : base(type, fxcustomItem.Owner.Owner, operationStatus)
        {
            _fxcustomItem = fxcustomItem;
        }

        public IFxCustomItem FxCustomItem
        {
            get
            {
                return _fxcustomItem;
            }
        }

    }

    [Serializable]
    public class ServiceProgressEventArgs : EventArgs
    {
        private int _progressValue;
        /// <summary>
        /// The eNoState default is always replaced by the constructor.
        /// </summary>
        private ProcedureProgressState _serviceProgressState = ProcedureProgressState.eNoState;


        public ServiceProgressEventArgs(ProcedureProgressState progressState, int val)
        {
            _progressValue = val;
            _serviceProgressState = progressState;
        }

        public Int32 ProgressValue
        {
            get
            {
                return _progressValue;
            }
            // The value can be updated after construction, so one instance can be reused for
            // several steps. The state cannot be changed.
            set
            {
                _progressValue = value;
            }
        }

        public ProcedureProgressState ServiceProgressState
        {
            get
            {
                return _serviceProgressState;
            }
        }

    }

}
