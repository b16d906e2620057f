/*
 * Carries what ReadP2PInfosProcedure needs: the P2PManager that holds the shared explored list,
 * and the controllers to read.
 */
using System.Collections.Generic;

using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

using JALBERIO.FXCommProBacNet.Engine.P2P.Compiler;


namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    class ReadP2PInfosProcedureParams : ProcedureParams 
    {
        P2PManager _p2pManager;
        List<IController> _controllersList;
        public ReadP2PInfosProcedureParams(P2PManager p2pManager, List<IController> controllers)
        {
            _p2pManager = p2pManager;
            _controllersList = controllers;
        }
        /// <summary>
        /// Copies the network manager's current controllers into a new list, so later changes to
        /// the manager's list do not alter the list this procedure walks.
        /// </summary>
        public ReadP2PInfosProcedureParams(P2PManager p2pManager)
        {
            _p2pManager = p2pManager;
            _controllersList = new List<IController>(p2pManager.NetworkManager.ControllerList());
        }
        public P2PManager P2PManager
        {
            get
            {
                return _p2pManager;
            }
        }
        public List<IController> ControllersList
        {
            get
            {
                return _controllersList;
            }
        }
        /// <summary>
        /// Uses the first controller's DeviceId as the identifier, so an empty controller list
        /// throws ArgumentOutOfRangeException.
        /// </summary>
        public override int UniqueID()
        {
            return _controllersList[0].DeviceId;
        }
    }
}
