/*
 * Wraps a BACnet analog input so the engine can explore, poll and write it. The constructor copies
 * the template's property values onto this object and keeps them in a visitable list. It then
 * attaches an FxObjectImp built with read-explore, light read-explore, poll-read and
 * write-property procedures. Nearly every interface member forwards to that FxObjectImp, which
 * holds the polling rate, counter, identity, owner, explored flag and value-changed event; only
 * FailureState and the property list live here.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Collections.Generics;


using JALBERIO.Common.Items;

using JALBERIO.BACnet.Core;


using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects
{
    public class AnalogInputFX : AnalogInput, ICommProObject, IPollableItem, IObjectRequestProvider
    {
        /// <summary>
        /// Holds the property values copied from the template, in the order reflection returned
        /// them; exposed through Properties for visitors.
        /// </summary>
        VisitableList<BACnetProperty> _propertyList;
        /// <summary>
        /// Starts true, so a new object is in failure state until something clears it.
        /// </summary>
        private bool _failureState = true;

        private FxObjectImp _privateImp;

        public AnalogInputFX( BACnetObject Template )
        {
            this._propertyList = new VisitableList<BACnetProperty>();
            // Properties are taken from the template's runtime type and written onto this object,
            // so each must exist on this type and be writable, or SetValue throws; a non-null
            // value that is not a BACnetProperty makes the cast throw InvalidCastException, while
            // a null value is added to the list as null.
            PropertyInfo[] properties = Template.GetType().GetProperties();
            for (int i = 0; i < properties.Length; i++)
            {
                properties[i].SetValue(this, properties[i].GetValue(Template, null), null);
                this._propertyList.Add((BACnetProperty)properties[i].GetValue(Template, null));
            }
            {
                List<ProcedureType> procList = new List<ProcedureType>();
                procList.Add(ProcedureType.ReadExplore);
                procList.Add(ProcedureType.ReadExploreLight);
                procList.Add(ProcedureType.ReadOnPoll);
                procList.Add(ProcedureType.WriteProperty);
                // The hashtable of procedure objects comes from the shared ObjectProcedureMaker;
                // the FxObjectImp also receives this object, and it is created only after all
                // properties have been copied.
                System.Collections.Hashtable procedures = AsyncEngine.Procedure.ObjectProcedureMaker.Instance().MakeProcedures(procList);
                _privateImp = new FxObjectImp(this, procedures);
            }
        }

        #region ICommProObject interface overrides
        /// <summary>
        /// Handlers are attached to the FxObjectImp's event, so it is the imp that raises value
        /// changes to them.
        /// </summary>
        public event ObjectValueChangedHandler ObjectValueChangedEvent
        {
            add
            {
                this._privateImp.ObjectValueChangedEvent += value;
            }
            remove
            {
                this._privateImp.ObjectValueChangedEvent -= value;
            }
        }
        public void Accept(IVisitor visitor) { visitor.Visit(this); }
        public bool FailureState { get { return _failureState; } set { _failureState = value; } }
        public double PollingRate 
        {
            get { return this._privateImp.PollingRate; }
            set { this._privateImp.PollingRate = value; } 
        }
        public int Counter 
        { 
            get { return this._privateImp.Counter; } 
            set { this._privateImp.Counter = value; } 
        }
        public int BACnetObjectIdentifier() { return this._privateImp.Identifier(); }
        public string UniqueIdentifier() 
        {  return this._privateImp.UniqueIdentifier(); }
        public string Name() {  return this._privateImp.Name(); }
        public eBACnetObjectTypes Type() { return this._privateImp.Type(); }
        public IController Owner { get { return this._privateImp.Owner; } set { this._privateImp.Owner = value; } }
        public bool IsExplored { get { return this._privateImp.IsExplored; } set { this._privateImp.IsExplored = value; } }
        #endregion ICommProObject Interface
        public VisitableList<BACnetProperty> Properties { get { return this._propertyList; } }


        /// <summary>
        /// Looks up through the FxObjectImp, not through the local property list.
        /// </summary>
        public BACnetProperty this[eBACnetPropertyIdentifier id] { get { return this._privateImp[id]; } }
        public void SetData(int id, string pValue)
        {
            this._privateImp.SetData(id, pValue);
        }

        #region IObjectRequestProvider - requests to drive controller

        /// <summary>
        /// Read and write requests are built by the FxObjectImp from the procedures registered in
        /// the constructor; this class only passes on the priority and read type.
        /// </summary>
        public WorkerRequest CreateObjectReadRequest(int priority, ReadProcedureType readType)
        {
            return (this._privateImp.CreateObjectReadRequest(priority, readType));
        }

        public WorkerRequest CreateObjectWriteRequest( int priority )
        {
            return (this._privateImp.CreateObjectWriteRequest(priority));
        }
        #endregion IObjectRequestProvider

    }
}
