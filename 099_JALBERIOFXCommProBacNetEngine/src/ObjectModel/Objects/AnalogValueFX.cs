/*
 * Adapts a BACnet analog value for the engine in the same way as the other FX object classes.
 * Properties are copied from a template by reflection onto this object and into a visitable list.
 * An FxObjectImp is built with explore, light explore, write and poll-read procedures, and most
 * members forward to it. Unlike the input and output classes, SetData here writes straight into
 * the local property list instead of going through the FxObjectImp.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Collections.Generics;


using JALBERIO.Common.Items;

using JALBERIO.BACnet.Core;

using JALBERIO.FxCommProBACnet.Driver;

using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects
{
    public class AnalogValueFX : AnalogValue, ICommProObject, IPollableItem, IObjectRequestProvider
    {
        VisitableList<BACnetProperty> _propertyList;
        /// <summary>
        /// Initialised to true, so every new instance starts in failure state.
        /// </summary>
        private bool _failureState = true;

        private FxObjectImp _privateImp;

        public AnalogValueFX(BACnetObject Template)
        {
            this._propertyList = new VisitableList<BACnetProperty>();
            // Each public property of the template's runtime type is copied onto this object and
            // cast into the list; a property this type lacks or cannot set makes SetValue throw,
            // and a non-null value that is not a BACnetProperty makes the cast throw.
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
                procList.Add(ProcedureType.WriteProperty);
                procList.Add(ProcedureType.ReadOnPoll);
                // Procedure objects come from the ObjectProcedureMaker singleton and are held by
                // the FxObjectImp for later read and write requests.
                System.Collections.Hashtable procedures = AsyncEngine.Procedure.ObjectProcedureMaker.Instance().MakeProcedures(procList);
                _privateImp = new FxObjectImp(this, procedures);
            }
        }

        #region ICommProObject interface overrides
        /// <summary>
        /// Forwarded to the FxObjectImp, which owns the event and raises it.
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
        public double PollingRate { get { return this._privateImp.PollingRate; } set { this._privateImp.PollingRate = value; } }
        public int Counter { get { return this._privateImp.Counter; } set { this._privateImp.Counter = value; } }
        public VisitableList<BACnetProperty> Properties { get { return this._propertyList; } }
        public int BACnetObjectIdentifier() { return this._privateImp.Identifier(); }
        public string UniqueIdentifier() { return this._privateImp.UniqueIdentifier(); }
        public string Name() { return this._privateImp.Name(); }
        public eBACnetObjectTypes Type() { return this._privateImp.Type(); }
        public IController Owner { get { return this._privateImp.Owner; } set { this._privateImp.Owner = value; } }
        public bool IsExplored { get { return this._privateImp.IsExplored; } set { this._privateImp.IsExplored = value; } }
        #endregion ICommProObject Interface

        /// <summary>
        /// The indexer reads through the FxObjectImp while SetData below edits _propertyList, so
        /// the two reach the same data only if the imp reads those same property objects.
        /// </summary>
        public BACnetProperty this[eBACnetPropertyIdentifier id] { get { return this._privateImp[id]; } }

        #region IObjectRequestProvider - requests to drive controller

        public WorkerRequest CreateObjectReadRequest(int priority, ReadProcedureType readType)
        {
            return (this._privateImp.CreateObjectReadRequest(priority, readType));
        }

        public WorkerRequest CreateObjectWriteRequest(int priority)
        {
            return (this._privateImp.CreateObjectWriteRequest(priority));
        }
        #endregion IObjectRequestProvider

        /// <summary>
        /// Finds the property with the given id in _propertyList and sets its Value to pValue
        /// unchanged, since Convert.ToString of a string returns that same string; an id with no
        /// matching property is silently ignored and nothing is created.
        /// </summary>
        public void SetData(int id, string pValue)
        {
            BACnetProperty pBACProperty = CommProUtility.FindBACnetPropertyById(id, this._propertyList);
            if (pBACProperty != null)
            {
                var dummy = pBACProperty.BACnetPropertyIdentifier;
                pBACProperty.Value = System.Convert.ToString(pValue);
            }

        }
    }
}
