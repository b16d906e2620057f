using System;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.P2P.Compiler;

namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
    /// <summary>
    /// EventHandler used to notify changes to the P2P Manager to interested listeners.
    /// </summary>
    internal delegate void OnChangeHandler();

    public interface IP2PManager : ICompilable
    {
        event EventHandler Update;

        /// <summary>
        /// Creates the new binding.
        /// </summary>
        IP2PBinding CreateBinding();
        /// <summary>
        /// The overloads differ only in what is given up front; priority and direction can still be
        /// changed later through SetPriority and SetP2PDirection.
        /// </summary>
        IP2PBinding CreateBinding(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject);
        IP2PBinding CreateBinding(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject, int priority, eP2PDirection direction);
        /// <summary>
        /// Adds the binding.
        /// </summary>
        /// <param name="bindingData">The binding data.</param>
        /// <returns>true the binding is added to the list, false the binding is already in the list</returns>
        bool AddBinding(IP2PBinding bindingData);
        /// <summary>
        /// Removes the binding.
        /// </summary>
        /// <param name="bindingData">The binding data.</param>
        void RemoveBinding(IP2PBinding bindingData);
        /// <summary>
        /// Contains the specified binding data.
        /// </summary>
        /// <param name="bindingData">The binding data.</param>
        /// <returns>true if the list already containes the binding</returns>
        bool Contains(IP2PBinding bindingData);

        /// <summary>
        /// Returns bool, so a requested direction may not be applied; check the result before
        /// assuming the binding changed.
        /// </summary>
        bool SetP2PDirection(IP2PBinding binding, eP2PDirection direction);

        void SetPriority(IP2PBinding binding, int priority);

        void SetLoopTime(int loopTime);
        /// <summary>
        /// Returns the List of the P2P Bindings.
        /// </summary>
        List<IP2PBinding> Bindings { get; }

        /// <summary>
        /// Marks the specified binding information as invalid.
        /// </summary>
        void Invalidate(IP2PBinding bindingData);
        /// <summary>
        /// Invalidates all bindings for the specified controller and also the ClientController if it is the same as the target.
        /// </summary>
        void Invalidate(IP2PControllerInfo controllerInfo);

        /// <summary>
        /// Keyed by BACnet object type; each value lists the property identifiers paired with that
        /// type.
        /// </summary>
        Dictionary<eBACnetObjectTypes, List<eBACnetPropertyIdentifier>> BindingRules { get; set; }

        /// <summary>
        /// Returns the controller information of the client controller.
        /// </summary>
        IP2PControllerInfo ClientController { get; }

        /// <summary>
        /// Returns the controllers that contain at least a server object.
        /// </summary>
        List<IP2PControllerInfo> ServerControllers { get; }
        
        /// <summary>
        /// Returns all the controllers that can be client or server controllers.
        /// </summary>
        List<IP2PControllerInfo> NetworkControllers { get; }
        int P2PTableVersion { get; }
        int P2PTableLoopTime { get; }
        int P2PTableID { get; }

        /// <summary>
        /// Lengths of the table header and of a single binding entry in the compiled table.
        /// </summary>
        int BindingHeaderLength { get; }
        int BindingEntryLength { get; }
        /// <summary>
        /// Tries the to recover binding.
        /// </summary>
        /// <param name="binding">The binding.</param>
        bool TryToRecoverBinding(IP2PBinding binding);
    }
}
