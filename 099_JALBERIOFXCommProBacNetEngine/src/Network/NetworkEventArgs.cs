/*
 * Event data for a network operation on one or more controllers. Both constructors store the
 * controllers in a list owned by the args, together with the NetworkOperation and the base
 * OperationStatus.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Network
{
    public class NetworkEventArgs : EngineEventArgs
    {
        List<IController> _controllerList;
        NetworkOperation _operation;

        public NetworkEventArgs(IController controller, NetworkOperation no, OperationStatus ops)
            : base(ops)
        {
            // A single controller is wrapped in a one-element list, so handlers read both forms
            // through controllerList.
            _controllerList = new List<IController>();
            _controllerList.Add(controller);
            _operation = no;
        }

        public NetworkEventArgs(List<IController> controllerList, NetworkOperation no, OperationStatus ops)
            : base(ops)
        {
            // Copies the caller's list, so later changes to it do not show in the event. The
            // controller objects themselves are shared.
            _controllerList = new List<IController>(controllerList);
            _operation = no;
        }

        public List<IController> controllerList
        {
            get
            {
                return _controllerList;
            }
        }

        public NetworkOperation NetworkOperation
        {
            get
            {
                return _operation;
            }
        }
    }
}
