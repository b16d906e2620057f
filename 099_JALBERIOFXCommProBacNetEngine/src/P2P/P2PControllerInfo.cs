/*
 * Holds one controller's identity (device ID, MAC address, network number), name, family ID,
 * network status, its object infos and a list of supported-service flags as plain get/set state.
 * Both lists are created in the constructor, so Objects is never null, and callers add to it in
 * place since it has no setter. Equality looks only at DeviceId and MacAddress.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
   /// <summary>
   /// It contains the controller information
   /// </summary>
   [Serializable]
   internal class P2PControllerInfo : IP2PControllerInfo
   {
      #region Attributes
      private bool _isFx;
      private Int32 _deviceId;
      private Int32 _macAddress;
      private Int32 _networkNumber;
      private UInt16 _familyID;
      private string _name;
      private List<IP2PObjectInfo> _IP2PObjectInfoList;
      private List<bool> _supportedServices;
      /// <summary>
      /// A new instance reads Offline until a caller sets the status.
      /// </summary>
      private NetworkStatus _networkStatus = NetworkStatus.Offline;
      #endregion

      public P2PControllerInfo()
      {
         _IP2PObjectInfoList = new List<IP2PObjectInfo>();
         _supportedServices = new List<bool>();
      }

      #region IControllerDecompiling


      public bool IsFx
      {
         get { return _isFx; }
         set { _isFx = value; }
      }
      public int DeviceId
      {       get { return _deviceId; }
         set { _deviceId = value; }
      }
      public int MacAddress
      {      get { return _macAddress; }
          set { _macAddress = value; }
      }

      public int NetworkNumber
      {
         get { return _networkNumber; }
         set { _networkNumber = value; }
      }

      public string Name
      {  get { return _name; }
          internal set { _name = value; }
      }

      public UInt16 FamilyID
      {
         get { return _familyID; }
         set { _familyID = value; }
      }

      public NetworkStatus NetworkStatus
      {
         get { return _networkStatus; }
         set { _networkStatus = value; }
      }

      public List<IP2PObjectInfo> Objects
      {
         get { return _IP2PObjectInfoList; }
      }

      /// <summary>
      /// Callers index this list by BACnet service number, so an index past the end of a short list
      /// throws ArgumentOutOfRangeException.
      /// </summary>
      public List<bool> SupportedServices
      {
         get { return _supportedServices; }
         set { _supportedServices = value; }
      }

      /// <summary>
      /// Name, network number, family and objects are ignored, so two infos with the same device ID
      /// and MAC match. A null argument throws.
      /// </summary>
      public bool Equals(IP2PControllerInfo controllerInfo)
      {
         return (DeviceId == controllerInfo.DeviceId && MacAddress == controllerInfo.MacAddress);
      }


      #endregion
   }
}
