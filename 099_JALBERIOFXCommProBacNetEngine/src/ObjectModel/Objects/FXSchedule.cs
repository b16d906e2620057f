/*
 * Exposes a BACnet Schedule object to the FX engine, built from a template whose public property
 * values are copied onto this instance and collected into a list. An FxObjectImp built from that
 * list and four procedures supplies identity, name, type, polling settings, change events, data
 * updates and read or write requests. Unlike the other FX object classes, SetData here applies no
 * range check. The class also holds a list of custom items, which it creates empty and hands out
 * through FxCustomItems.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.CommPro;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects
{
    /// <summary>
    /// This class abstracts the general BACnet object representing the 
    /// Schedule object of communicating Controllers.
    /// </summary>
    public class FXSchedule : Schedule, IFxCustomPoint, IObjectRequestProvider
    {
        VisitableList<BACnetProperty> _propertyList;
        /// <summary>
        /// Created empty, and nothing in this class adds to it; callers fill it through the
        /// reference that FxCustomItems returns.
        /// </summary>
        VisitableList<IFxCustomItem> _fxItemsList;
        FxObjectImp _privateImp;
        /// <summary>
        /// Starts true. No method here changes it; only the setter does.
        /// </summary>
        bool _failureState = true;

        public FXSchedule(BACnetObject Template)
        {
            _propertyList = new VisitableList<BACnetProperty>();
            foreach (System.Reflection.PropertyInfo p in Template.GetType().GetProperties())
            {
                // Copies the value of each public property of the template onto this instance. The
                // value is also cast to BACnetProperty and added to the list, so the template's
                // public properties must all be BACnetProperty values.
                p.SetValue(this, p.GetValue(Template, null), null);
                _propertyList.Add((BACnetProperty)p.GetValue(Template, null));
            }

            List<ProcedureType> neededProcedureList = new List<ProcedureType>
            {
                ProcedureType.ReadExplore,
                ProcedureType.ReadExploreLight,
                ProcedureType.WriteProperty,
                ProcedureType.ReadOnPoll
            };

            Hashtable procedureList = ObjectProcedureMaker.Instance().MakeProcedures(neededProcedureList);

            // The helper is built only after the list is complete, because its constructor takes
            // the list through Properties, sorts it and maps it by property id.
            _privateImp = new FxObjectImp(this, procedureList);
            _fxItemsList = new VisitableList<IFxCustomItem>();
        }

        #region Interface ICommProObject

        public event ObjectValueChangedHandler ObjectValueChangedEvent
        {
            // Handlers are kept by the helper and called with this object as sender each time one
            // of the four procedures reports received data.
            add { _privateImp.ObjectValueChangedEvent += value; }
            remove { _privateImp.ObjectValueChangedEvent -= value; }
        }

        public void Accept(IVisitor visitor)
        {
            visitor.Visit(this);
        }

        public bool FailureState
        {
            get { return _failureState; }
            set { _failureState = value; }
        }

        #endregion

        #region Interface IPollableItem

        /// <summary>
        /// Property used by the Polling process to determine if a POLL is needed
        /// </summary>
        public double PollingRate
        {
            // Reads return the helper's last rate other than 101, starting at 5.
            get { return _privateImp.PollingRate; }
            set { _privateImp.PollingRate = value; }
        }

        /// <summary>
        /// Property used by the Polling process 
        /// </summary>
        public int Counter
        {
            get { return _privateImp.Counter; }
            set { _privateImp.Counter = value; }
        }

        #endregion

        #region Interface IBACnetObject

        /// <summary>
        /// Integer identifier that represents the object
        /// </summary>
        public int BACnetObjectIdentifier()
        {
            return _privateImp.Identifier();
        }

        public String UniqueIdentifier()
        {
            return _privateImp.UniqueIdentifier();
        }

        /// <summary>
        /// The name that identifies the object
        /// </summary>
        public string Name()
        {
            return _privateImp.Name();
        }

        /// <summary>
        /// The type of object.
        /// </summary>
        public eBACnetObjectTypes Type()
        {
            return _privateImp.Type();
        }

        public IController Owner
        {
            get { return _privateImp.Owner; }
            set { _privateImp.Owner = value; }
        }

        /// <summary>
        /// Flag to know if the object is successfully initialized
        /// </summary>
        public bool IsExplored
        {
            get { return _privateImp.IsExplored; }
            set { _privateImp.IsExplored = value; }
        }

        public VisitableList<BACnetProperty> Properties
        {
            get { return _propertyList; }
        }

        public BACnetProperty this[eBACnetPropertyIdentifier id]
        {
            // Looks the id up in the helper's map, which was built from the sorted property list.
            get { return _privateImp[id]; }
        }

        #endregion

        public void SetData(int id, string pValue)
        {
            // Every id, including the present value, is passed to the helper without validation,
            // and the failure flag is left unchanged.
            _privateImp.SetData(id, pValue);
        }

        public WorkerRequest CreateObjectReadRequest(int priority, ReadProcedureType readType)
        {
            return _privateImp.CreateObjectReadRequest(priority, readType);
        }

        /// <summary>
        /// Method used to create a Write Procedure request
        /// </summary>
        public WorkerRequest CreateObjectWriteRequest(int priority)
        {
            return _privateImp.CreateObjectWriteRequest(priority);
        }

        /// <summary>
        /// Returns the field itself rather than a copy, so changes made by the caller are seen by
        /// every later caller.
        /// </summary>
        public VisitableList<IFxCustomItem> FxCustomItems()
        {
            return _fxItemsList;
        }
    }
}
