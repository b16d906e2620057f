/*
 * Event data naming the procedure type behind an operation. ExploreOperationEventArgs adds a list
 * of Int32 object identifiers.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    public class OperationEventArgs : EventArgs
    {
        ProcedureType _procType;

        public OperationEventArgs(ProcedureType OperationType)
        {
            _procType = OperationType;
        }

        public ProcedureType OperationType
        {
            get
            {
                return _procType;
            }
        }
    }


    public class ExploreOperationEventArgs : OperationEventArgs
    {
        List<Int32> _ObjectIdentifierList;

        public ExploreOperationEventArgs(ProcedureType t, List<Int32> list)
            : base(t)
        {
            // The list is kept by reference rather than copied, so changes its owner makes after
            // the event is raised are visible to handlers.
            _ObjectIdentifierList = list;
        }

        public List<Int32> ObjectIdentifierList
        {
            get
            {
                return _ObjectIdentifierList;
            }
        }
    }

}
