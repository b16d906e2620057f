/*
 * Builds a P2PControllerInfo snapshot of one IController. Visit copies the identity and status,
 * turns the ProtocolServicesSupported bit string into a bool list and marks Fx controllers with
 * their family ID. It then adds an object info for every object whose type is a key in the binding
 * rules, carrying the properties listed for that type. Each visitor owns a single info created in
 * its constructor, so visiting a second controller overwrites the identity fields and appends more
 * objects to the same list.
 */
using System;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Utilities.GenericsDataStructures.Visitors;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
   /// <summary>
   /// the P2P controller  info visitor
   /// </summary>
   internal class P2PControllerInfoVisitor : IVisitor<IController>
   {
      #region Private Attributes

      private P2PControllerInfo _p2pcontrollerInfo;
      private Dictionary<eBACnetObjectTypes, List<eBACnetPropertyIdentifier>> _bindingRules;

      #endregion

      #region Constructor
/// <summary>
      /// Constructor of the P2PControllerInfoVisitor
      /// </summary>
      public P2PControllerInfoVisitor(Dictionary<eBACnetObjectTypes, List<eBACnetPropertyIdentifier>> bindingRules)
      {
         _p2pcontrollerInfo = new P2PControllerInfo();
         _bindingRules = bindingRules;
      }
      #endregion

      #region IVisitor<IController> Members
      /// <summary>
      /// Gets if the iterator is completed
      /// </summary>
      public bool HasCompleted
      {
         // Always false, so a driver that stops on completion never stops because of this visitor.
         get { return false; }
      }

      /// <summary>
      /// Gets the controller info from teh p2p controller info visitor
      /// </summary>
      public P2PControllerInfo P2PControllerInfo
      {
         get { return (_p2pcontrollerInfo); }
      }

      /// <summary>
      /// Visit implementation in order to tell the list 
      /// of variables from this visitor.
      /// </summary>
      /// <param name="controller">The controller to visit</param>
      public virtual void Visit(IController controller)
      {
         _p2pcontrollerInfo.Name = controller.Name;
         _p2pcontrollerInfo.DeviceId = controller.DeviceId;
         _p2pcontrollerInfo.MacAddress = controller.MacAddress;
         _p2pcontrollerInfo.NetworkNumber = controller.NetworkNumber;
         _p2pcontrollerInfo.NetworkStatus = controller.NetworkStatus;
         // The resulting list is indexed by service number, as P2PBinding reads the
         // readPropertyMultiple flag.
         List<bool> list = CommProConverter.BitStringArrayToList(controller.DeviceObject()[eBACnetPropertyIdentifier.ProtocolServicesSupported].Value);
         _p2pcontrollerInfo.SupportedServices = list;
         // Only FxController instances count as Fx; for any other controller FamilyID keeps its
         // default of 0.
         IFxController ctl = controller as FxController;
         _p2pcontrollerInfo.IsFx = (ctl != null);
         if(ctl!=null)
         {
            _p2pcontrollerInfo.FamilyID = ctl.FamilyID;
         }
       
         
         Check.Ensure(controller.Objects() is ObjectRepository);
        
         controller.Objects();
         // Only object types that are keys in the rules are collected. With the rules from
         // P2PManager._InitBindingRules, any type outside AI, AO, AV, BI, BO, BV and MSV is
         // skipped.
         foreach (eBACnetObjectTypes objectType in _bindingRules.Keys)
         {
            List<ICommProObject> list2 = controller.Objects().GetObjectsByType(objectType);
            foreach (ICommProObject obj in list2)
            {
               P2PObjectInfo objInfo = _makeObjInfo(obj);
               _p2pcontrollerInfo.Objects.Add(objInfo);
            }
         }

      }
      #endregion
      #region private methods

      private P2PObjectInfo _makeObjInfo(ICommProObject obj)
      {
         // The parent is this visitor's own info, so each object links back to the snapshot being
         // built.
         P2PObjectInfo objInfo = new P2PObjectInfo(obj.BACnetObjectIdentifier(), obj.Name(), _p2pcontrollerInfo);
         List<eBACnetPropertyIdentifier> properties;
         // An object whose type has no rule gets an info with an empty property list.
         if (_bindingRules.TryGetValue(obj.Type(), out properties))
         {
            foreach (eBACnetPropertyIdentifier pi in properties)
            {
               // The raw property value is copied as is; for MSV the NumberOfStates value is later
               // passed to int.Parse by P2PManager._CheckNumberOfStates.
               BACnetProperty property = obj[pi];
               P2PPropertyInfo propInfo = new P2PPropertyInfo(property.BACnetPropertyIdentifier, property.Value, objInfo);
               objInfo.Properties.Add(propInfo);
            }
         }
         return objInfo;
      }


      #endregion
   }
}
