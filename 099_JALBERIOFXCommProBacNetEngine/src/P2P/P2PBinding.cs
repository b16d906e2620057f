using System;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.P2P.Compiler;

namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
   /// <summary>
   /// The implementation of the binding class:(class BindingEntry)
   /// </summary>
   [Serializable]
   internal class P2PBinding : IP2PBinding
   {
      #region Attributes
      private IP2PObjectInfo _client;
      private IP2PObjectInfo _server;

      /// <summary>
      /// Default priority is 0x10, which is 16.
      /// </summary>
      private int _priority = 0x10;
      private eP2PDirection _direction;

      private bool _isValid = true;
      private bool _pushOnChange;
      private bool _covSupported;
      private bool _rpmSupported;
      private bool _arrayIndexSupported;
      private IDiagnosticInfo _diagnosticInfo;

    #endregion


      internal P2PBinding()
      {
      }

      internal P2PBinding(IP2PObjectInfo client, IP2PObjectInfo server)
      {
         _client = client;
         _server = server;
         int id = Convert.ToInt32(eBACnetServicesSupported.readPropertyMultiple);
         // Throws if the server's service list is shorter than the READ_PROPERTY_MULTIPLE index or
         // its controller is null.
         _rpmSupported = server.ParentController.SupportedServices[id];
      }

      internal P2PBinding(IP2PObjectInfo client, IP2PObjectInfo server, int priority, eP2PDirection mode)
      {
         _client = client;
         _server = server;
         _priority = priority;
         _direction = mode;
         _rpmSupported = server.ParentController.SupportedServices[Convert.ToInt32(eBACnetServicesSupported.readPropertyMultiple)];
      }

      internal P2PBinding(IP2PControllerInfo clientController, List<IP2PControllerInfo> serverControllers, BindingEntry entry)
       {
          // A placeholder built from the entry's device id and MAC is replaced by the matching
          // known server controller, if there is one.
          P2PControllerInfo serverController = new P2PControllerInfo();
          serverController.DeviceId = entry.DeviceObjectIdentifier;
          serverController.MacAddress = entry.MSTPDeviceAddress;

         foreach (P2PControllerInfo pci in serverControllers)
         {
            if(pci.Equals(serverController))
            {
               serverController = pci;
            }
         }

         P2PObjectInfo serverObject = new P2PObjectInfo(entry.ObjectIdentifier, serverController);
         P2PPropertyInfo serverProperty = new P2PPropertyInfo(entry.PropertyIdentifier, "", serverObject);
         serverObject.Properties.Add(serverProperty);
         // Swaps the matching object in the controller's list for the new one, keeping the old
         // name.
         _Update(serverController, serverObject);

         P2PObjectInfo clientObject = new P2PObjectInfo(entry.InternalObjectIdentifier, clientController);
         P2PPropertyInfo clientProperty = new P2PPropertyInfo(entry.InternalPropertyIdentifier, "", clientObject);
         clientObject.Properties.Add(clientProperty);
         _Update(clientController, clientObject);

         _client = clientObject;
         _server = serverObject;
         _priority = entry.Priority;
         _pushOnChange = entry.PushOnChangeSupported;
         _direction = (entry.IsPull)?eP2PDirection.Pull:eP2PDirection.Push;
         _covSupported = entry.COVSupported;
         _rpmSupported = entry.ReadPropertyMultipleSupported;
         _arrayIndexSupported = entry.UseArrayIndex;
         // A binding to an unknown server stays on the placeholder, which defaults to Offline, so
         // it is marked invalid.
         _isValid = (serverController.NetworkStatus==NetworkStatus.Online);
       }

      #region IBinding Members
      /// <summary>
      /// It gets/sets the client object
      /// </summary>
      public IP2PObjectInfo ClientObject
      {
         get { return _client; }
         set { _client = value; }
      }

      /// <summary>
      /// It gets/sets the server object
      /// </summary>
      public IP2PObjectInfo ServerObject
      {
         get { return _server; }
         set { _server = value; }
      }
      /// <summary>
      /// It gets/sets the priority
      /// </summary>
      public Int32 Priority
      {
         get { return _priority; }
         set { _priority = value; }
      }

      /// <summary>
      /// It gets whether The MASTER device processes servers
      /// on their Change of Values (COV). If true, it means that the MASTER device
      /// must be informed on when the server present value is modified.
      /// </summary>
      public bool PushOnChange
      {
         get { return _pushOnChange; }
      }

      /// <summary>
      /// It gets/sets the mode in which a MASTER device processes communication with a specific server.
      /// It could be PULL or PUSH tranfer modes.
      /// </summary>
      public eP2PDirection P2PDirection
      {
         get { return _direction; }
         set { _direction = value; }
      }

      /// <summary>
      /// It yields whether The MASTER and  The Server support the COV.
      /// If true, it means that the MASTER  's server must be informed on when the server present value
      /// is modified, and when and how the MASTER device must be informed.
      /// </summary>
      public bool COVSupported
      {
         get { return _covSupported; }
      }

      /// <summary>
      /// It yields whether The MASTER or  The Server support the ReadPropertyMultiple
      /// </summary>
      public bool RPMSupported
      {
         get { return _rpmSupported; }
         set { _rpmSupported = value; }
      }

      /// <summary>
      /// It yields whether  The MASTER or  The Server support the ArrayIndex
      /// If true, the MASTER must store the specified property or interpreter the received 
      /// value at the specified indec on this array
      /// </summary>
      public bool ArrayIndexSupported
      {
         get { return _arrayIndexSupported; }
      }

      /// <summary>
      /// It determines whether the binding is the same or not
      /// </summary>
      /// <param name="bindingData">binding data</param>
      /// <returns>true if they are same</returns>
      public bool Equals(IP2PBinding bindingData)
      {
         // Equality only compares client and server objects; priority and direction are ignored.
         return (ClientObject.Equals(bindingData.ClientObject) && ServerObject.Equals(bindingData.ServerObject));
      }

      /// <summary>
      /// It gets and setes the validity of this binding regarding the logic proceess
      /// </summary>
      public bool IsValid
      {
         get { return _isValid; }
         set { _isValid = value; }
      }

      /// <summary>
      /// It yields the Diagonistic Info object associated to this binding
      /// </summary>
      public IDiagnosticInfo DiagnosticInfo
      {
         get { return _diagnosticInfo; }
      }
      #endregion

      public void SetDiagnosticInfo(DiagnosticInfo diagnostiInfo)
      {
         _diagnosticInfo = diagnostiInfo;
      }

      private string _RetrieveObjectName(IP2PControllerInfo controller, int objectID)
      {
         string objName = string.Empty;
         for(int i=0; i< controller.Objects.Count; i++)
         {
            if(controller.Objects[i].Id== objectID)
            {
               objName = controller.Objects[i].Name;
               break;
            }
         }
         return objName;
      }

      private void _FillDeviceInfo(IP2PControllerInfo serverController, List<IP2PControllerInfo> serverControllers)
      {
         string name = string.Empty;

         for(int i=0; i<serverControllers.Count; i++)
         {
            if(serverControllers[i].DeviceId == serverController.DeviceId && serverControllers[i].MacAddress==serverController.MacAddress)
            {
               name = serverControllers[i].Name;
               (serverController as P2PControllerInfo).NetworkStatus= NetworkStatus.Online;
               break;
            }
         }
         (serverController as P2PControllerInfo).Name = name;
      }

      private void _Update(IP2PControllerInfo controllerInfo, IP2PObjectInfo objectInfo)
      {
         foreach (IP2PObjectInfo objcInfo in controllerInfo.Objects)
         {
            if (objcInfo.Equals(objectInfo))
            {
               // The loop breaks right after changing the list, which keeps foreach from throwing
               // on the modified collection.
               controllerInfo.Objects.Remove(objcInfo);
               (objectInfo as P2PObjectInfo).Name = (objcInfo as P2PObjectInfo).Name;
               controllerInfo.Objects.Add(objectInfo);
               break;
            }
         }
      }
   }
}
