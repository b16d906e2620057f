using System;
using System.Collections.Generic;
using System.Resources;
using System.Linq;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
   namespace Compiler
   {
      /// <summary>
      /// The P2PManager class
      /// </summary>
      internal class P2PManager : MarshalByRefObject, IP2PManager, ICompilable
      {
         #region Attributes
         /// <summary>
         /// Single shared instance; the binding table, diagnostic table and explored list are
         /// static too, so every caller sees the same state.
         /// </summary>
         private static P2PManager _manager;
         private INetworkManager _networkManager;
         private static BindingTable _bindingTable;
         private static DiagnosticTable _diagnosticTable;
         private List<IP2PBinding> _bindings;
         private static List<IController> _exploredControllers;
         private Dictionary<eBACnetObjectTypes, List<eBACnetPropertyIdentifier>> _bindingRules;
         #endregion
  

#region Constructors

         /// <summary>
         /// Constructor of  P2PManager 
         /// </summary>
         /// <param name="nm">the current network manager</param>
         private P2PManager(INetworkManager nm)
         {
            _networkManager = nm;
            // Controllers removed from the network must also drop out of the explored list, so the
            // handler is attached once, at construction.
            _networkManager.RemoveControllerEvent += new RemoveControllerHandler(_networkManager_RemoveControllerEvent);
            _bindingTable = new BindingTable();
            _diagnosticTable = new DiagnosticTable();
            _bindings = new List<IP2PBinding>();
            _exploredControllers = new List<IController>();
            _InitBindingRules();
         }

        #endregion

#region Static Methods

		 /// <summary>
		 /// Allows to obtain the static instance of this class.
		 /// </summary>
		 /// <param name="nm">the network Manager</param>
		 /// <returns>an instance if the P2PManager model</returns>
		 public static P2PManager Instance(INetworkManager nm)
		 {
			// The network manager passed on later calls is ignored; only the first caller's
			// manager is kept.
			if (_manager == null)
			{
				_manager = new P2PManager(nm);
			}
			return _manager;
		 }
		
#endregion

         #region 'Must Override' BaseClass implementation

		 /// <summary>
		 /// Returning null gives the remoted object an unlimited lifetime, so it is not collected
		 /// while remote clients hold it.
		 /// </summary>
		 public override object InitializeLifetimeService()
		 {
			return null;
		 }

         #endregion

         /// <summary>
         /// Raised when a binding has been updated
         /// </summary>
         public event EventHandler Update;

         #region all check methos into the table

         /// <summary> It creates a new  binding
         /// </summary>
         /// <returns>the new binding info </returns>
         public IP2PBinding CreateBinding()
         {
            return new P2PBinding();
         }

         /// <summary>
         /// It yields the P2P binding
         /// </summary>
         /// <param name="clientObject">the client object</param>
         /// <param name="serverObject">the server object</param>
         /// <returns></returns>
         public IP2PBinding CreateBinding(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject)
         {
            // An existing binding with the same client and server is returned instead of a
            // duplicate; with a null client or server and no match, null comes back.
            IP2PBinding result = null;
            result = _FindBinding(clientObject, serverObject);
            if (result == null && clientObject != null && serverObject != null)
            {
               result = new P2PBinding(clientObject, serverObject);
            }
            return result;
         }

         /// <summary>
         /// It yields the P2P binding
         /// </summary>
         /// <param name="clientObject">the client object</param>
         /// <param name="serverObject">the server object</param>
         /// <param name="priority">priority of the binding</param>
         /// <param name="direction">binding direction</param>
         /// <returns>the new binding</returns>
         public IP2PBinding CreateBinding(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject, int priority,
            eP2PDirection direction)
         {
            IP2PBinding result = null;
            result = _FindBinding(clientObject, serverObject);
            // Unlike the two-argument overload, this one does not check for null objects before
            // building a new binding.
            if (result == null)
            {
               result = new P2PBinding(clientObject, serverObject, priority, direction);
            }
            return result;
         }

         /// <summary>
         /// Adds a new binding
         /// </summary>
         /// <param name="bindingData">the new binding</param>
         /// <returns>true if it is added</returns>
         public bool AddBinding(IP2PBinding bindingData)
         {
            // Always reports success; the binding is appended to both the list and the table, even
            // if an equal one is already present.
            bool isAdded = true;
            P2PBinding result = bindingData as P2PBinding;
            _bindings.Add(result);
            _bindingTable.AddEntry(result);
            return isAdded;
         }

         /// <summary>
         /// Removes "physically" an existing binding
         /// </summary>
         /// <param name="bindingData">the binding to remove</param>
         public void RemoveBinding(IP2PBinding bindingData)
         {
            if (bindingData != null && Contains(bindingData))
            {
               // The stored instance is looked up again so the exact object held in the list and
               // table is the one removed.
               P2PBinding result = _FindBinding(bindingData.ClientObject, bindingData.ServerObject) as P2PBinding;
               _bindings.Remove(result);
               _bindingTable.RemoveEntry(result);
            }
         }

         /// <summary>
         /// true if the table contains the binding data
         /// </summary>
         /// <param name="bindingData">the binding</param>
         /// <returns>true if it is in the table </returns>
         public bool Contains(IP2PBinding bindingData)
         {
            bool isInList = false;
            // The loop scans the whole list even after a match is found.
            foreach (IP2PBinding binding in _bindings)
            {
               if (binding.Equals(bindingData))
               {
                  isInList = true;
               }
            }
            return isInList;
         }

         /// <summary>
         /// Gets the list of managing bindings
         /// </summary>
         public List<IP2PBinding> Bindings
         {
            get { return _bindings; }
         }

         /// <summary>
         /// It invalidates the binding data object
         /// </summary>
         /// <param name="bindingData">the binding data</param>
         public void Invalidate(IP2PBinding bindingData)
         {
            // Only the first matching binding is marked invalid, and Update fires once for it.
            foreach (IP2PBinding binding in _bindings)
            {
               if (binding.Equals(bindingData))
               {
                  binding.IsValid = false;
                  if (null != Update)
                  {
                     Update(this, EventArgs.Empty);
                  }
                  break;
               }
            }
         }

         /// <summary>
         /// It invalidates the controller info
         /// </summary>
         /// <param name="controllerInfo"></param>
         public void Invalidate(IP2PControllerInfo controllerInfo)
         {
            foreach (IController controller in _networkManager.ControllerList())
            {
               if (controllerInfo.DeviceId == controller.DeviceId)
               {
                  (controller as Controller).SetP2PInfosUnavailable();
               }
            }
         }

         /// <summary>
         /// It sets the P2P direction
         /// </summary>
         /// <param name="binding">the new binding</param>
         /// <param name="direction">the direction</param>
         /// <returns>true if it is OK</returns>
         public bool SetP2PDirection(IP2PBinding binding, eP2PDirection direction)
         {
            bool isOk = true;
            foreach (IP2PBinding bd in _bindings)
            {
               if (bd.Equals(binding))
               {
                  // Only multi-state client objects get the state-count check; every other type is
                  // accepted for any direction.
                  if (binding.ClientObject.Type == eBACnetObjectTypes.MSV)
                  {
                     isOk = _CheckNumberOfStates(binding.ClientObject, binding.ServerObject, direction);
                  }
                  if (isOk)
                  {
                     _bindingTable.SetP2PDirection(binding, direction);
                  }
               }
            }
            return isOk;
         }

         /// <summary>
         /// It sets the Priority
         /// </summary>
         /// <param name="binding">the new binding</param>
         /// <param name="priority">the priority field</param>
         public void SetPriority(IP2PBinding binding, int priority)
         {
            foreach (IP2PBinding bd in _bindings)
            {
               if (bd.Equals(binding))
               {
                  _bindingTable.SetPriority(binding, priority);
               }
            }
         }

         /// <summary>
         /// It sets the Loop Time
         /// </summary>
         /// <param name="loopTime"> loop Time</param>
         public void SetLoopTime(int loopTime)
         {
            _bindingTable.Header.LoopTime = loopTime;
         }

         /// <summary>
         /// It obtains the Client Controller
         /// </summary>
         public IP2PControllerInfo ClientController
         {
            get { return _makeClientControllerInfo(); }
         }

         /// <summary>
         /// It obtains the server controller
         /// </summary>
         public List<IP2PControllerInfo> ServerControllers
         {
            get { return _makeServerControllerInfo(); }
         }

         /// <summary>
         /// It obtains the Network Controllers
         /// </summary>
         public List<IP2PControllerInfo> NetworkControllers
         {
            get { return _makeNetworkControllerInfo(); }
         }

         /// <summary>
         /// It obtains/sets the bindings rules
         /// </summary>
         public Dictionary<eBACnetObjectTypes, List<eBACnetPropertyIdentifier>> BindingRules
         {
            get { return _bindingRules; }
            set { _bindingRules = value; }
         }

         /// <summary>
         /// It obtains the p2p Table version
         /// </summary>
         public int P2PTableVersion
         {
            // The table version is always reported as 0.
            get { return 0; }
         }

         /// <summary>
         /// It obtains the p2p table loop time
         /// </summary>
         public int P2PTableLoopTime
         {
            get { return _bindingTable.Header.LoopTime; }
         }

         /// <summary>
         /// It gets th ip2p table id
         /// </summary>
         public int P2PTableID
         {
            get { return _bindingTable.Header.TableID; }
         }

         /// <summary>
         /// It yields the binding table header length
         /// </summary>
         public int BindingHeaderLength
         {
            // Fixed sizes of the controller's table format, in bytes: the header is 8 and each
            // binding entry is 32.
            get { return 8; }
         }

         /// <summary>
         /// It yields the binding table entry legth
         /// </summary>
         public int BindingEntryLength
         {
            get { return 32; }
         }

#endregion

		 /// <summary>
		 /// It try to recover a binding
		 /// </summary>
		 /// <param name="newBinding">the new binding object</param>
		 /// <returns>true if it could be tried once again</returns>
		 public bool TryToRecoverBinding(IP2PBinding newBinding)
		 {
			bool recoverable = false;
			IP2PObjectInfo serverObject = null;
			// we find the list of controllers
			foreach (IP2PControllerInfo controllerInfo in ServerControllers)
			{
			   // A server controller matches only when both device id and MAC address agree; the
			   // object inside it must match on id and instance.
			   if ((newBinding.ServerObject.ParentController.DeviceId == controllerInfo.DeviceId) &&
				  (newBinding.ServerObject.ParentController.MacAddress == controllerInfo.MacAddress))
			   {
				  foreach (IP2PObjectInfo objInfo in controllerInfo.Objects)
				  {
					 if (objInfo.Id == newBinding.ServerObject.Id && objInfo.Instance == newBinding.ServerObject.Instance)
					 {
						serverObject = objInfo;
						recoverable = true;
					 }
				  }
			   }
			}
			foreach (IP2PBinding existingBinding in _bindings)
			{
			   if (existingBinding.Equals(newBinding))
			   {
				  // Without a live server object the existing binding is left as it is, including
				  // its validity flag.
				  if (recoverable)
				  {
					 existingBinding.ServerObject = serverObject;
					 existingBinding.IsValid = recoverable;
				  }
			   }
			}
			return recoverable;
		 }

         #region'Compiler' rules

         /// <summary>
         /// It compiles the header and bindings to a bytes array
         /// </summary>
         /// <returns>the array</returns>
         public byte[] Compile()
         {
            // Reading ClientController rebuilds the client info from the current controller;
            // Convert.ToByte throws if the MAC is outside 0..255.
            byte mac = Convert.ToByte(ClientController.MacAddress);
            _bindingTable.ClientMacAddress = mac;
            return _bindingTable.Compile();
         }

         /// <summary>
         /// It decompiles the header and bindings from a bytes array
         /// </summary>
         /// <param name="bytes"> array</param>
         public bool Decompile(byte[] bytes)
         {
            bool ok = true;
            // Bindings are cleared first, so after a failed decode the list may be empty or partly
            // filled.
            _bindings.Clear();
            // The table must be decoded before parsing, since the parsed bindings are built from
            // its entries.
            ok &= _bindingTable.Decompile(bytes);
            ok &= _ParseBindings();
            return ok;
         }

         /// <summary>
         /// It decompiles the diagnostics from a bytes array
         /// </summary>
         /// <param name="bytes"> array</param>
         public bool DecompileDiagnostics(byte[] bytes)
         {
            bool ok = true;
            ok &= _diagnosticTable.Decompile(bytes);
            ok &= _AddDiagnosticInfos();
            return ok;
         }

         internal void Clean()
         {
            _bindingTable.Clear();
            _diagnosticTable.Clear();
            _bindings.Clear();
         }

         #endregion

         #region internal populated values
         internal List<IController> P2PExploredControllers
         {
            get { return _exploredControllers; }
         }

         internal INetworkManager NetworkManager
         {
            get { return _networkManager; }
         }

         #endregion

         #region private methods
         /// <summary>
         /// Pull needs client states &gt;= server states; push needs client states &lt;= server
         /// states. Example: client 3, server 5 fails pull and passes push. A missing property
         /// counts as 0, and a value that does not parse fails the check.
         /// </summary>
         private bool _CheckNumberOfStates(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject,
                                           eP2PDirection direction)
         {
            bool isOk = true;
            int clientCount = 0;
            int serverCount = 0;
            try
            {
               foreach (IP2PPropertyInfo propertyInfo in clientObject.Properties)
               {
                  if (propertyInfo.Id == (int)eBACnetPropertyIdentifier.NumberOfStates)
                  {
                     clientCount = int.Parse(propertyInfo.Value);
                  }
               }
               foreach (IP2PPropertyInfo propertyInfo in serverObject.Properties)
               {
                  if (propertyInfo.Id == (int)eBACnetPropertyIdentifier.NumberOfStates)
                  {
                     serverCount = int.Parse(propertyInfo.Value);
                  }
               }
               if (direction == eP2PDirection.Pull)
               {
                  if (clientCount < serverCount)
                  {
                     isOk = false;
                  }
               }
               else
               {
                  if (clientCount > serverCount)
                  {
                     isOk = false;
                  }
               }
            }
            catch
            {
               isOk = false;
            }
            return isOk;
         }

         /// <summary>
         /// It yields the controller info of the current controller
         /// </summary>
         /// <returns></returns>
         private IP2PControllerInfo _makeClientControllerInfo()
         {
            Controller cntrl = _networkManager.CurrentController() as Controller;
            P2PControllerInfoVisitor v = new P2PControllerInfoVisitor(_bindingRules);
            v.Visit(cntrl);
            _bindingTable.ClientMacAddress = v.P2PControllerInfo.MacAddress;
            return v.P2PControllerInfo;
         }

         /// <summary>
         /// It yields the list of controllers in the same network as the current controller
         /// </summary>
         /// <returns></returns>
         private List<IP2PControllerInfo> _makeServerControllerInfo()
         {
            List<IP2PControllerInfo> serverControllers = new List<IP2PControllerInfo>();
            foreach (IController controller in _networkManager.ControllerList())
            {
               // Only other controllers on the current controller's network number whose P2P info
               // is available are offered as servers.
               if (controller.IsP2PInfoAvailable && (_networkManager.CurrentController() != controller) &&
                   (_networkManager.CurrentController().NetworkNumber == controller.NetworkNumber))
               {
                  P2PControllerInfoVisitor v = new P2PControllerInfoVisitor(_bindingRules);
                  v.Visit(controller);
                  serverControllers.Add(v.P2PControllerInfo);
               }
            }
            return serverControllers;
         }

         /// <summary>
         /// It yields the list of controllers in the same network as the current controller
         /// </summary>
         /// <returns></returns>
         private List<IP2PControllerInfo> _makeNetworkControllerInfo()
         {
            List<IP2PControllerInfo> serverControllers = new List<IP2PControllerInfo>();
            foreach (IController controller in _networkManager.ControllerList())
            {
               // Same as the server list but without the availability filter, so controllers whose
               // P2P info is unavailable are included.
               if ((_networkManager.CurrentController() != controller) && (_networkManager.CurrentController().NetworkNumber == controller.NetworkNumber))
               {
                  P2PControllerInfoVisitor v = new P2PControllerInfoVisitor(_bindingRules);
                  v.Visit(controller);
                  serverControllers.Add(v.P2PControllerInfo);
               }
            }
            return serverControllers;
         }


         #region internal bindings registered method

         private void bindingData_OnChange()
         {
            if (null != Update)
            {
               Update(this, EventArgs.Empty);
            }
         }
         #endregion


         /// <summary>
         /// It finds a certain binding
         /// </summary>
         /// <param name="clientObject">client object</param>
         /// <param name="serverObject">server Object</param>
         /// <returns>the binding</returns>
         private IP2PBinding _FindBinding(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject)
         {
            IP2PBinding result = null;
            foreach (IP2PBinding binding in _bindings)
            {
               // If several bindings match, the last one in the list wins.
               if (binding.ClientObject.Equals(clientObject) && (binding.ServerObject.Equals(serverObject)))
               {
                  result = binding;
               }
            }
            return result;
         }

         /// <summary>
         /// It parses a list of bindings
         /// </summary>
         /// <returns>true if OK</returns>
         private bool _ParseBindings()
         {
            bool ok = true;
            try
            {
               foreach (BindingEntry binding in _bindingTable.Entries)
               {
                  // ServerControllers is rebuilt on every entry, visiting each controller again.
                  P2PBinding binding1 = new P2PBinding(ClientController, ServerControllers, binding);
                  // Each entry keeps a back reference to its binding so diagnostics can later be
                  // attached by entry index.
                  binding.Binding = binding1;
                  _bindings.Add(binding1);
               }
               ok &= _bindingTable.CheckTableID();
            }
            catch
            {
               ok = false;
            }
            return ok;
         }

        
         private bool _AddDiagnosticInfos()
         {
            bool ok = true;
            // Assumes the diagnostic entries line up one-to-one with the binding table entries; an
            // extra diagnostic entry throws an index error.
            for (int i = 0; i < _diagnosticTable.Entries.Count; i++)
            {
               DiagnosticInfo diagnosticInfo = new DiagnosticInfo(_diagnosticTable.Entries[i]);
               (_bindingTable.Entries[i].Binding as P2PBinding).SetDiagnosticInfo(diagnosticInfo);
            }
            return ok;
         }


         private bool _CheckClientIdentity(byte[] bytes)
         {
            // The client MAC is read from byte 4 of the table bytes.
            int macId = bytes[4];
            return _bindingTable.ClientMacAddress == macId;
         }

         /// <summary>
         /// Sets the binding rules depending on the specification
         /// </summary>
         private void _InitBindingRules()
         {
            // Only these object types can be bound; each lists the properties copied into object
            // info. Multi-state carries NUMBER_OF_STATES for the state-count check.
            _bindingRules = new Dictionary<eBACnetObjectTypes, List<eBACnetPropertyIdentifier>>();
            // Analog Input
            List<eBACnetPropertyIdentifier> properties = new List<eBACnetPropertyIdentifier>();
            properties.Add(eBACnetPropertyIdentifier.PresentValue);
            properties.Add(eBACnetPropertyIdentifier.Units);
            _bindingRules.Add(eBACnetObjectTypes.AI, properties);
            // Analog Output
            properties = new List<eBACnetPropertyIdentifier>();
            properties.Add(eBACnetPropertyIdentifier.PresentValue);
            properties.Add(eBACnetPropertyIdentifier.Units);
            _bindingRules.Add(eBACnetObjectTypes.AO, properties);
            // Analog Value
            properties = new List<eBACnetPropertyIdentifier>();
            properties.Add(eBACnetPropertyIdentifier.PresentValue);
            properties.Add(eBACnetPropertyIdentifier.Units);
            _bindingRules.Add(eBACnetObjectTypes.AV, properties);
            // Binary Input
            properties = new List<eBACnetPropertyIdentifier>();
            properties.Add(eBACnetPropertyIdentifier.PresentValue);
            _bindingRules.Add(eBACnetObjectTypes.BI, properties);
            // Binary Output
            properties = new List<eBACnetPropertyIdentifier>();
            properties.Add(eBACnetPropertyIdentifier.PresentValue);
            _bindingRules.Add(eBACnetObjectTypes.BO, properties);
            // Binary Value
            properties = new List<eBACnetPropertyIdentifier>();
            properties.Add(eBACnetPropertyIdentifier.PresentValue);
            _bindingRules.Add(eBACnetObjectTypes.BV, properties);
            // Multistate Value
            properties = new List<eBACnetPropertyIdentifier>();
            properties.Add(eBACnetPropertyIdentifier.PresentValue);
            properties.Add(eBACnetPropertyIdentifier.NumberOfStates);
            _bindingRules.Add(eBACnetObjectTypes.MSV, properties);
         }


         #endregion

         #region Events handlers
         void _networkManager_RemoveControllerEvent(object sender, NetworkEventArgs e)
         {
            foreach (IController controller in e.controllerList)
            {
               // Contains is checked first so Remove is called only for listed controllers.
               if (_exploredControllers.Contains(controller))
               {
                  _exploredControllers.Remove(controller);
               }
            }
         }
         #endregion
      }
   }
}
