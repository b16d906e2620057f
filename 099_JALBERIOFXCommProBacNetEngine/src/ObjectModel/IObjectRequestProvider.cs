/*
 * Builds worker requests that read or write objects. A read takes a priority and a
 * ReadProcedureType; a write takes only a priority.
 */
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects;


namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    public interface IObjectRequestProvider
    {
        /// <summary>
        /// The priority is a plain int; WorkerRequestPriority.eDefault has the value 1.
        /// </summary>
        WorkerRequest CreateObjectReadRequest(int priority, ReadProcedureType readType);
        WorkerRequest CreateObjectWriteRequest(int priority);
    }


}
