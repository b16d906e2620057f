/*
 * Wraps a BACnet Multi-state Value object for the FX engine. Construction copies a template's
 * public property values onto this instance and into a property list, then creates an FxObjectImp
 * from that list and four procedures. Almost every member simply forwards to that helper:
 * identity, name, type, owner controller, explored flag, polling settings, change events and
 * request creation. SetData checks a present value against the range 1 to 256 before storing it
 * and raises the failure flag when the value falls outside it.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.CommPro;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects
{
    /// <summary>
    /// This class abstracts the general BACnet object representing the 
    /// Multi-state Value object of communicating Controllers.
    /// </summary>
    public class MultiStateValueFX : MultiStateValue, ICommProObject, IObjectRequestProvider
    {
        VisitableList<BACnetProperty> _propertyList;
        /// <summary>
        /// True from the start. SetData only ever sets it to true; clearing it is left to the
        /// setter.
        /// </summary>
        bool _failureState = true;
        /// <summary>
        /// Created last in the constructor, because it reads, sorts and maps the property list that
        /// the loop fills.
        /// </summary>
        FxObjectImp _privateImp;

        public MultiStateValueFX(BACnetObject Template)
        {
            _propertyList = new VisitableList<BACnetProperty>();
            // Each public property of the template's runtime type is written onto this instance
            // and also added to the list, cast to BACnetProperty. A property of another type makes
            // the cast throw during construction.
            foreach (System.Reflection.PropertyInfo p in Template.GetType().GetProperties())
            {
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

            // Gives the helper the four procedures it looks up by type when it builds full,
            // select, polled read and write requests.
            Hashtable procedureList = ObjectProcedureMaker.Instance().MakeProcedures(neededProcedureList);

            _privateImp = new FxObjectImp(this, procedureList);
        }

        #region Interface ICommProObject

        public event ObjectValueChangedHandler ObjectValueChangedEvent
        {
            // Handlers are held by the helper and invoked with this object as sender after any of
            // its procedures receives data.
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
            // The helper starts at 5. A value of 101 is stored but is not returned on later reads,
            // which keep the previous rate.
            get { return _privateImp.PollingRate; }
            set { _privateImp.PollingRate = value; }
        }

        /// <summary>
        /// Property used by the Polling process 
        /// </summary>
        public int Counter
        {
            // Starts at 60 in the helper. It is kept for the polling process and is not changed by
            // anything here.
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
            // Served from the helper's map, which holds only the properties present when the
            // helper was constructed.
            get { return _privateImp[id]; }
        }

        #endregion

        public void SetData(int id, string pValue)
        {
            switch (id)
            {
                // Accepts present values from 1 to 256 inclusive. For example, "1" and "256" are
                // stored, but "0" and "257" only set the failure flag. Unparsable or overflowing
                // text throws and is caught, which sets the flag too.
                case (int)eBACnetPropertyIdentifier.PresentValue:
                    try
                    {
                        Int32 number = Convert.ToInt32(pValue);
                        if (number > 0 && number <= 256)
                        {
                            _privateImp.SetData(id, pValue);
                        }
                        else
                        {
                            _failureState = true;
                        }
                    }
                    catch (Exception)
                    {
                        _failureState = true;
                    }
                    break;
                // All other ids are forwarded to the helper unchanged, and the helper ignores any
                // id it cannot find.
                default:
                    _privateImp.SetData(id, pValue);
                    break;
            }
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
    }
}
