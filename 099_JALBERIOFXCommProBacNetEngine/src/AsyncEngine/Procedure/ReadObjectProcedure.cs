/*
 * Reads the properties of a BACnet object from its controller and writes the results into the
 * object model. Three variants differ only in which properties they pick: those flagged
 * ReadOnInit, ReadOnSelect or ReadOnPoll. Begin first tries one ReadPropertyMultiple request; for
 * controllers without transmit segmentation it falls back to one ReadProperty per property on
 * certain errors or for slave controllers. Both paths fill a list of IPropertyData, and
 * UpdateObjectModelVisitor copies the values into the object and adjusts each property's flags.
 * Timeouts and busy replies set the owning controller offline.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Utilities.GenericsDataStructures.Visitors;

using JALBERIO.BACnet.Core;

using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	/// <summary>
	/// Base procedure; the subclasses override only the two list builders, so Begin, both read
	/// paths and the offline handling are shared.
	/// </summary>
	class ReadObjectProcedure : IProcedure
	{
		protected IObjectAccessService _objectAccessService;
		protected DoWorkEventArgs _eDoWorkEventArgs;
        protected string _procedureName = "EXPLOREOBJECTPROCEDURE";
		
		public event OperationStatusHandler DataReceivedEvent;
        public event NetworkStatusHandler DeviceOfflineEvent;
				
		public ReadObjectProcedure(IObjectAccessService objectAccessService)
		{
			_objectAccessService = objectAccessService;
		}
		
		/// <summary>
		/// Returns true only when the chosen read path ends with error 0; the object is then marked
		/// explored and DataReceivedEvent fires with ReadExplore. A thrown exception or an offline
		/// controller marks the object as not explored and in failure instead. When the service is
		/// disconnected or cancellation is pending, e.Cancel stays true and nothing on the object
		/// changes.
		/// </summary>
		public virtual bool Begin(BackgroundWorker worker, DoWorkEventArgs e)
		{
			bool bExplored = false;
            int error = 0;
			_eDoWorkEventArgs = e; 
			_eDoWorkEventArgs.Cancel = true;
			
			if (_objectAccessService.IsConnected &&
                !(worker.CancellationPending))
			{
				_eDoWorkEventArgs.Cancel = false;
				
				ReadObjectProcedureParams prms = (ReadObjectProcedureParams)e.Argument;            
			    ICommProObject commProObj = prms.Object;
				IController icontroller = commProObj.Owner;
				

                Check.Invariant(icontroller != null);
                Check.Invariant(commProObj != null);

                if (commProObj != null &&
                    icontroller != null &&
                    icontroller.NetworkStatus == NetworkStatus.Online)
                {
                    try
                    {
                        // SegmentationSupported of the controller's device object decides the
                        // strategy, and a device that can send segmented replies gets only the
                        // multi-read.
                        eBACnetSegmentation useSegmentation =
                            CommProConverter.ToBACnetSegmenation(((BACnetProperty)(icontroller.DeviceObject().SegmentationSupported)).Value);

                        if (useSegmentation == eBACnetSegmentation.SegmentedBoth ||
                            useSegmentation == eBACnetSegmentation.SegmentedTransmit) //performe a single read using ReadPropertyMultiple 
                        {
                            error = _performeMultiRead(commProObj);
                        }
                        else
                        {
                            // Without transmit segmentation the multi-read is still tried first.
                            // The per-property read then replaces its result when the reply was
                            // -116 or -117, and always for a slave controller, so for slaves both
                            // requests go out and only the second error code is judged.
                            error = _performeMultiRead(commProObj);

                            if (error == -116 || //unaccpaeatble len
						        error == -117 || //inconsistency
                                commProObj.Owner is ISlaveController) //slaves cannot support segmentation
                            {
                                error = _performeSingleRead(commProObj);
                            }
                        }

                        // Only zero counts as success, so a multi-read ending with
                        // Property_is_not_an_array can update the model yet leave bExplored false.
                        if (error == 0)
                        {
                            bExplored = true;
                            commProObj.IsExplored = true;
                            if (DataReceivedEvent != null)
                            {
                                DataReceivedEvent(this, new OperationEventArgs(ProcedureType.ReadExplore));
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        LogTracer.WriteException("ReadObjectProcedure->", ex);
                        bExplored = false;
                        if (commProObj != null)
                        {
                            commProObj.IsExplored = false;
                            commProObj.FailureState = true;
                        }
                    }
                }
                else
                {
                    bExplored = false;

                    if (commProObj != null)
                    {
                        commProObj.IsExplored = false;
                        commProObj.FailureState = true;
                    }
                }

			}
			
			return bExplored;
		}
		
		/// <summary>
		/// Only flags the event args saved by Begin; it sends nothing to the device.
		/// </summary>
		public virtual void Cancel()
		{
			_eDoWorkEventArgs.Cancel = true;
		}

        /// <summary>
        /// Per-property path: builds the property list, reads each property into readDataList and
        /// then applies every collected entry to the model, with slave controllers going through
        /// the direct-address variant. The returned code is the last one seen by the loop, so it
        /// reflects either the final property read or the timeout that stopped it. Entries read
        /// before a timeout are still applied, and an empty list returns Service_Successful without
        /// any request.
        /// </summary>
        protected virtual int _performeSingleRead(ICommProObject commProObj)
        {
            // FailureState is cleared up front, and this method never sets it again.
            commProObj.FailureState = false;
            int error = -1000; //out of range--> no error happened until now
            
            IController icontroller = commProObj.Owner;
            int address = commProObj.Owner.DeviceId;

            eBACnetObjectTypes objType = commProObj.Type();
            int objInstance = BACnetUtility.GetObjInstanceFromObjIdentifier(commProObj.BACnetObjectIdentifier());
            List<BACnetProperty> lstPropertyToBeRead = _makeReadPropertyList(commProObj);
            VisitableList<IPropertyData> readDataList = new VisitableList<IPropertyData>();

            if (icontroller is ISlaveController)
            {
                error = _executeDirectAddressReadProperty(commProObj, lstPropertyToBeRead, readDataList);
            }
            else
            {
                error = _executeStandardReadProperty(commProObj, lstPropertyToBeRead, readDataList);
            }
            
            UpdateObjectModelVisitor visitor = new UpdateObjectModelVisitor(commProObj);
            readDataList.Accept(visitor);
            return error;
        }

		/// <summary>
		/// Sends one ReadPropertyMultiple for all selected properties to the controller's DeviceId.
		/// Timeout, ADPU_Timeout or Device_Busy set the controller offline and leave the model
		/// untouched. A reply of 0 or Property_is_not_an_array is applied through the visitor, and
		/// any other code marks the object as failed. The raw service code is returned for Begin to
		/// judge.
		/// </summary>
		protected virtual int _performeMultiRead(ICommProObject commProObj)
		{
            commProObj.FailureState = false;

            int error = -1000; //out of range--> no error happened until now
			
			IController icontroller = commProObj.Owner;
			int    address  = commProObj.Owner.DeviceId;
			
			eBACnetObjectTypes objType = commProObj.Type();
            int objInstance = BACnetUtility.GetObjInstanceFromObjIdentifier(commProObj.BACnetObjectIdentifier());
            List<int> lstObjIdentifierToBeRead = new List<int>(1);
            lstObjIdentifierToBeRead.Add(commProObj.BACnetObjectIdentifier());
            VisitableList<IPropertyData> readDataList = null;
            // The returned property list is discarded; only the PropertyData entries are sent, one
            // per selected property, each carrying the object identifier and the property id.
            _makeReadPropertyMultipleList(commProObj, out readDataList);
            List<IPropertyData> propertyDataList = readDataList;

            // propertyDataList starts as the very list held in readDataList, and the visitor below
            // walks readDataList, not propertyDataList.
            error = _objectAccessService.ReadPropertyMultiple(address,
                                                              ref propertyDataList);

			if (error == (int)BacNetStandardError.ADPU_Timeout || 
				error == (int)BacNetStandardError.Timeout ||
                error == (int)BacNetStandardError.Device_Busy) 
			{
                LogTracer.WriteMessage("ReadProcedure on obj " + commProObj.Name() + 
                                       "completed with ADPU_Timeout -> Controller " +
				                       commProObj.Owner.DeviceId + " is OFFLINE ");

				_changeControllerNetworkStatus(icontroller);
			}
			else if (error == 0 ||
                     error == (int)BacNetStandardError.Property_is_not_an_array)
			{
				UpdateObjectModelVisitor visitor = new UpdateObjectModelVisitor(commProObj);
                readDataList.Accept(visitor);
			}
			else
                commProObj.FailureState = true;

            return error;
		}

        /// <summary>
        /// Selects properties flagged ReadOnInit and IsSupported. All non-Fx ones come first, then
        /// the Fx ones, which are added only when the owner is an FxController. Example: with
        /// non-Fx A, Fx B and non-Fx C, an FxController yields A, C, B and any other controller
        /// yields A, C.
        /// </summary>
        protected virtual List<BACnetProperty> _makeReadPropertyList(ICommProObject commProObj)
        {
            List<BACnetProperty> lstPropertyToBeRead = 
                new List<BACnetProperty>();

            IController icontroller = commProObj.Owner;
            bool atRuntime = (icontroller is FxController);

            foreach (BACnetProperty prop in commProObj.Properties)
            {
                int propertyId = prop.BACnetPropertyIdentifier;

                // For slave controllers, MaxMasters and MaxInfoFrames are marked unsupported on
                // the model itself. They drop out of this read and stay out of every builder that
                // tests IsSupported until something sets the flag again.
                if ((commProObj.Owner is ISlaveController) &&
                    (propertyId == (int)eBACnetPropertyIdentifier.MaxMasters ||
                     propertyId == (int)eBACnetPropertyIdentifier.MaxInfoFrames))
                {
                    prop.CommissioningQualifiers.IsSupported = false;
                }


                if (!prop.CommissioningQualifiers.ReadOnInit ||
                     !prop.CommissioningQualifiers.IsSupported)
                    continue;

                if (!prop.GenericQualifiers.IsFx)
                {
                    lstPropertyToBeRead.Add(prop);
                }
            }


            //read Fx properties
            if (atRuntime == true)
            {
                foreach (BACnetProperty prop in commProObj.Properties)
                {
                    int propertyId = prop.BACnetPropertyIdentifier;

                    if (!prop.CommissioningQualifiers.ReadOnInit ||
                         !prop.CommissioningQualifiers.IsSupported)
                        continue;

                    if (prop.GenericQualifiers.IsFx)
                    {
                        lstPropertyToBeRead.Add(prop);
                    }
                }

            }


            return lstPropertyToBeRead;
        }

        /// <summary>
        /// Same selection and order as _makeReadPropertyList, but it also builds a parallel
        /// readDataList with one PropertyData per chosen property, keyed by the object's identifier
        /// and the property id. The Ensure check holds both lists to equal length. Unlike the
        /// per-property builder, it does not apply the slave rule for MaxMasters and MaxInfoFrames.
        /// </summary>
        protected virtual List<BACnetProperty> _makeReadPropertyMultipleList(ICommProObject commProObj,
                                                                             out VisitableList<IPropertyData> readDataList)
        {
            IController icontroller = commProObj.Owner;
            List<BACnetProperty> lstPropertyToBeRead = new List<BACnetProperty>();
            readDataList = new VisitableList<IPropertyData>();
            bool atRuntime = (icontroller is FxController);

            foreach (BACnetProperty prop in commProObj.Properties)
            {
                int propertyId = prop.BACnetPropertyIdentifier;
                if (!prop.CommissioningQualifiers.ReadOnInit ||
                     !prop.CommissioningQualifiers.IsSupported)
                    continue;

                if (!prop.GenericQualifiers.IsFx)
                {
                    lstPropertyToBeRead.Add(prop);
                    IPropertyData propertyData = new PropertyData(commProObj.BACnetObjectIdentifier(), propertyId);
                    readDataList.Add(propertyData);
                }
            }


            //read Fx properties
            if (atRuntime == true)
            {
                foreach (BACnetProperty prop in commProObj.Properties)
                {
                    int propertyId = prop.BACnetPropertyIdentifier;

                    if (!prop.CommissioningQualifiers.ReadOnInit ||
                         !prop.CommissioningQualifiers.IsSupported)
                        continue;

                    if (prop.GenericQualifiers.IsFx)
                    {
                        lstPropertyToBeRead.Add(prop);
                        IPropertyData propertyData = new PropertyData(commProObj.BACnetObjectIdentifier(), propertyId);
                        readDataList.Add(propertyData);
                    }
                }

            }

            
            Check.Ensure(readDataList.Count == lstPropertyToBeRead.Count);
            return lstPropertyToBeRead;
        }

        /// <summary>
        /// Needs the concrete Controller type, since SetNetworkStatus is reached only through it.
        /// </summary>
        protected void _changeControllerNetworkStatus(IController icontroller)
        {
            Check.Ensure(icontroller is Controller);

            Controller controller = icontroller as Controller;
            controller.SetNetworkStatus(NetworkStatus.Offline);
        }

        /// <summary>
        /// Reads each property in list order via ReadPropertySingle against the owning controller,
        /// and each entry starts with SOFTWARE_RESET_FAILURE as its error code before the read. On
        /// Timeout, ADPU_Timeout or Device_Busy the controller goes offline and the loop stops
        /// without adding that entry. Every other result, failed or not, is appended for the
        /// visitor.
        /// </summary>
        protected virtual int _executeStandardReadProperty(ICommProObject commProObj, 
                                                           List<BACnetProperty> propertyToBeRead,
                                                           VisitableList<IPropertyData> pListReadValues)
        {
	        int nRpmErrorCode = (int)(BacNetStandardError.Service_Successful);

            foreach (BACnetProperty prop in propertyToBeRead)
            {
                IPropertyData propertyData = new PropertyData(commProObj.BACnetObjectIdentifier());
                int propertyId = prop.BACnetPropertyIdentifier;
                propertyData.PropertyId = propertyId;
                propertyData.ErrorCode = (int)BacNetStandardError.SOFTWARE_RESET_FAILURE;

                    nRpmErrorCode = ReadPropertySingle.ReadProperty(_objectAccessService,
                        commProObj.Owner,
                        ref propertyData);

                    if (nRpmErrorCode == (int)BacNetStandardError.ADPU_Timeout ||
						nRpmErrorCode == (int)BacNetStandardError.Timeout ||
                        nRpmErrorCode == (int)BacNetStandardError.Device_Busy) 
					{

                        LogTracer.WriteMessage("ReadProcedure on obj " + commProObj.Name() + 
                                               "completed with ADPU_Timeout -> Controller " +
						                       commProObj.Owner.DeviceId + " is OFFLINE ");

                       _changeControllerNetworkStatus(commProObj.Owner);
                        break;
                    }

                    pListReadValues.Add(propertyData);
            }

            return nRpmErrorCode;
        }

        /// <summary>
        /// Same loop as _executeStandardReadProperty, but it passes the owner cast to
        /// ISlaveController; it is called only for slave owners.
        /// </summary>
        protected virtual int _executeDirectAddressReadProperty(ICommProObject commProObj,
                                                                List<BACnetProperty> propertyToBeRead,
                                                                VisitableList<IPropertyData> pListReadValues)
        {
            int nRpmErrorCode = (int)(BacNetStandardError.Service_Successful);
            ISlaveController controller = commProObj.Owner as ISlaveController;

            foreach (BACnetProperty prop in propertyToBeRead)
            {
                IPropertyData propertyData = new PropertyData(commProObj.BACnetObjectIdentifier());
                int propertyId = prop.BACnetPropertyIdentifier;
                propertyData.PropertyId = propertyId;
                propertyData.ErrorCode = (int)BacNetStandardError.SOFTWARE_RESET_FAILURE;

                    nRpmErrorCode = ReadPropertySingle.ReadProperty(_objectAccessService,
                        controller,
                        ref propertyData);

                    if (nRpmErrorCode == (int)BacNetStandardError.ADPU_Timeout ||
						nRpmErrorCode == (int)BacNetStandardError.Timeout ||
                        nRpmErrorCode == (int)BacNetStandardError.Device_Busy) 
					{

                        LogTracer.WriteMessage("ReadProcedure on obj " + commProObj.Name() + 
                                               "completed with ADPU_Timeout -> Controller " +
						                       commProObj.Owner.DeviceId + " is OFFLINE ");

                        _changeControllerNetworkStatus(controller);
                        break;
                    }

                    pListReadValues.Add(propertyData);

            }

            return nRpmErrorCode;
        }		
	}

    /// <summary>
    /// Picks properties flagged ReadOnSelect in place of ReadOnInit; everything else is inherited.
    /// </summary>
    class ReadLightObjectProcedure : ReadObjectProcedure
    {
        public ReadLightObjectProcedure(IObjectAccessService objectAccessService)
            : base(objectAccessService)
        {
            _objectAccessService = objectAccessService;
            _procedureName = "READLIGHTOBJECTPROCEDURE";
        }

        /// <summary>
        /// Keeps the base order of non-Fx properties first, but filters on IsSupported and
        /// ReadOnSelect. It lacks the base rule that marks MaxMasters and MaxInfoFrames unsupported
        /// for slave controllers.
        /// </summary>
        protected override List<BACnetProperty> _makeReadPropertyList(ICommProObject commProObj)
        {
            IController icontroller = commProObj.Owner;
            List<BACnetProperty> lstPropertyToBeRead = new List<BACnetProperty>();
            bool atRuntime = (icontroller is FxController);
            
            foreach (BACnetProperty prop in commProObj.Properties)
            {
                int propertyId = prop.BACnetPropertyIdentifier;

                if (!prop.CommissioningQualifiers.IsSupported ||
                    !prop.CommissioningQualifiers.ReadOnSelect)
                    continue;

                 if (!prop.GenericQualifiers.IsFx)
                     lstPropertyToBeRead.Add(prop);
            }


            //read Fx properties
            if (atRuntime == true)
            {
                foreach (BACnetProperty prop in commProObj.Properties)
                {
                    int propertyId = prop.BACnetPropertyIdentifier;

                    if (!prop.CommissioningQualifiers.IsSupported ||
                        !prop.CommissioningQualifiers.ReadOnSelect)
                        continue;

                    if (prop.GenericQualifiers.IsFx)
                        lstPropertyToBeRead.Add(prop);
                }
            }

            return lstPropertyToBeRead;
        }

        /// <summary>
        /// Builds the ReadOnSelect set for the multi-read with one PropertyData per chosen
        /// property, in the same order as _makeReadPropertyList, so both read paths cover the same
        /// properties.
        /// </summary>
        protected override List<BACnetProperty> _makeReadPropertyMultipleList(ICommProObject commProObj,
                                                                              out VisitableList<IPropertyData> readDataList)
        {
            IController icontroller = commProObj.Owner;
            List<BACnetProperty> lstPropertyToBeRead = new List<BACnetProperty>();
            readDataList = new VisitableList<IPropertyData>();
            bool atRuntime = (icontroller is FxController);

            foreach (BACnetProperty prop in commProObj.Properties)
            {
                int propertyId = prop.BACnetPropertyIdentifier;

                if (!prop.CommissioningQualifiers.ReadOnSelect ||
                    !prop.CommissioningQualifiers.IsSupported)
                    continue;

                if (!prop.GenericQualifiers.IsFx)
                {
                    lstPropertyToBeRead.Add(prop);
                    IPropertyData propertyData = new PropertyData(commProObj.BACnetObjectIdentifier(), propertyId);
                    readDataList.Add(propertyData);
                }
            }


            //read Fx properties
            if (atRuntime == true)
            {
                foreach (BACnetProperty prop in commProObj.Properties)
                {
                    int propertyId = prop.BACnetPropertyIdentifier;

                    if (!prop.CommissioningQualifiers.ReadOnSelect ||
                        !prop.CommissioningQualifiers.IsSupported)
                        continue;

                    if (prop.GenericQualifiers.IsFx)
                    {
                        lstPropertyToBeRead.Add(prop);
                        IPropertyData propertyData = new PropertyData(commProObj.BACnetObjectIdentifier(), propertyId);
                        readDataList.Add(propertyData);
                    }
                }
            }

            Check.Ensure(readDataList.Count == lstPropertyToBeRead.Count);
            return lstPropertyToBeRead;

        }
    }

    /// <summary>
    /// Worker argument for the ReadObjectProcedure family; Begin casts e.Argument to this type.
    /// </summary>
    class ReadObjectProcedureParams : ProcedureParams
    {
        private ICommProObject _commProObject;

        public ReadObjectProcedureParams()
        { }

        public ReadObjectProcedureParams(ICommProObject obj)
        {
            _commProObject = obj;
        }

        public ICommProObject Object
        {
            get
            {
                return _commProObject;
            }
        }

        /// <summary>
        /// Identity is the hash of the object's UniqueIdentifier, so two parameter sets for the
        /// same object give the same ID. Object is null when the parameterless constructor is used.
        /// </summary>
        public override int UniqueID()
        {
            return _commProObject.UniqueIdentifier().GetHashCode();
        }
    }

    /// <summary>
    /// Applies each read result to the object model: it copies valid values into the object and
    /// updates the property's qualifiers from the error code of invalid ones.
    /// </summary>
    class UpdateObjectModelVisitor : IVisitor<IPropertyData>
    {
        private ICommProObject _commProObj;

        public UpdateObjectModelVisitor(ICommProObject o)
        {
            _commProObj = o;
        }

        #region IVisitor<IDataPropertyRead> Members

        /// <summary>
        /// Always false, so the visitor never asks to stop early.
        /// </summary>
        public bool HasCompleted
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// The property is looked up by the entry's PropertyId before the validity test, so each
        /// entry must name a property of the object. A valid entry writes its value through SetData
        /// and marks the property supported again, undoing any earlier unsupported mark. An invalid
        /// entry is logged and passed to _markPropertyUnsupported.
        /// </summary>
        public virtual void Visit(IPropertyData pReadData)
        {
            BACnetProperty bacnetProperty = _commProObj[(eBACnetPropertyIdentifier)pReadData.PropertyId];

            if (pReadData.IsValid())
            {
                Check.Invariant(pReadData.IsValid());
                _commProObj.SetData(pReadData.PropertyId, pReadData.Value);
                bacnetProperty.CommissioningQualifiers.IsSupported = true;
            }
            else
            {
                LogTracer.WriteError("ExploreObjectProcedure error code: " + 
                                     ((BacNetStandardError)pReadData.ErrorCode) +
                                     "Obj name " + _commProObj.Name() +
                                     "Property ID " + pReadData.PropertyId);
                _markPropertyUnsupported(bacnetProperty, pReadData.ErrorCode);
            }
        }

        #endregion
        
        /// <summary>
        /// Unknown_Property hides the property and marks it unsupported, while
        /// Optional_Functionality_Not_Supported only marks it unsupported. Any other code, such as
        /// a timeout, leaves both flags as they are, so the property stays eligible for later
        /// reads.
        /// </summary>
        protected void _markPropertyUnsupported(BACnetProperty property, int code)
        {
            BacNetStandardError error = (BacNetStandardError)code;

            if (error == BacNetStandardError.Unknown_Property)
            {
                property.CommissioningQualifiers.IsVisible = false;
                property.CommissioningQualifiers.IsSupported = false;
            }
            else if ((int)error == (int)BacNetStandardError.Optional_Functionality_Not_Supported)
            {
                property.CommissioningQualifiers.IsSupported = false;
            }
        }
    }

    /// <summary>
    /// Picks properties flagged ReadOnPoll; selection order, read paths and offline handling are
    /// inherited from ReadObjectProcedure.
    /// </summary>
    class ReadOnPollObjectProcedure : ReadObjectProcedure
    {
        public ReadOnPollObjectProcedure(IObjectAccessService objectAccessService)
            : base(objectAccessService)
        {
            _objectAccessService = objectAccessService;
            _procedureName = "READONPOLLOBJECTPROCEDURE";
        }

        /// <summary>
        /// ReadOnPoll version of the per-property list: supported, poll-flagged non-Fx properties
        /// come first, then the Fx ones for FxController owners.
        /// </summary>
        protected override List<BACnetProperty> _makeReadPropertyList(ICommProObject commProObj)
        {
            IController icontroller = commProObj.Owner;
            List<BACnetProperty> lstPropertyToBeRead = new List<BACnetProperty>();
            bool atRuntime = (icontroller is FxController);

            foreach (BACnetProperty prop in commProObj.Properties)
            {
                int propertyId = prop.BACnetPropertyIdentifier;

                if (!prop.CommissioningQualifiers.IsSupported ||
                    !prop.CommissioningQualifiers.ReadOnPoll)
                    continue;

                 if (!prop.GenericQualifiers.IsFx)
                     lstPropertyToBeRead.Add(prop);
            }


            //read Fx properties
            if (atRuntime == true)
            {
                foreach (BACnetProperty prop in commProObj.Properties)
                {
                    int propertyId = prop.BACnetPropertyIdentifier;

                    // For Fx properties on the single-read path this tests ReadOnPoll, so the
                    // per-property and multi-read paths choose the same Fx set.
                    if (!prop.CommissioningQualifiers.IsSupported ||
                         !prop.CommissioningQualifiers.ReadOnPoll)
                        continue;

                    if (prop.GenericQualifiers.IsFx)
                        lstPropertyToBeRead.Add(prop);
                }
            }

            return lstPropertyToBeRead;
        }

        /// <summary>
        /// Multi-read counterpart that builds parallel PropertyData entries with the same filter
        /// and order; the Ensure check holds both lists to equal length.
        /// </summary>
        protected override List<BACnetProperty> _makeReadPropertyMultipleList(ICommProObject commProObj,
                                                                              out VisitableList<IPropertyData> readDataList)
        {
            IController icontroller = commProObj.Owner;
            List<BACnetProperty> lstPropertyToBeRead = new List<BACnetProperty>();
            readDataList = new VisitableList<IPropertyData>();
            bool atRuntime = (icontroller is FxController);

            foreach (BACnetProperty prop in commProObj.Properties)
            {
                int propertyId = prop.BACnetPropertyIdentifier;

                if (!prop.CommissioningQualifiers.ReadOnPoll ||
                    !prop.CommissioningQualifiers.IsSupported)
                    continue;

                if (!prop.GenericQualifiers.IsFx)
                {
                    lstPropertyToBeRead.Add(prop);
                    IPropertyData propertyData = new PropertyData(commProObj.BACnetObjectIdentifier(), propertyId);
                    readDataList.Add(propertyData);
                }
            }


            //read Fx properties
            if (atRuntime == true)
            {
                foreach (BACnetProperty prop in commProObj.Properties)
                {
                    int propertyId = prop.BACnetPropertyIdentifier;

                    if (!prop.CommissioningQualifiers.IsSupported ||
                        !prop.CommissioningQualifiers.ReadOnPoll)
                        continue;

                    if (prop.GenericQualifiers.IsFx)
                    {
                        lstPropertyToBeRead.Add(prop);
                        IPropertyData propertyData = new PropertyData(commProObj.BACnetObjectIdentifier(), propertyId);
                        readDataList.Add(propertyData);
                    }
                }
            }

            Check.Ensure(readDataList.Count == lstPropertyToBeRead.Count);
            return lstPropertyToBeRead;
        }
    }
}
