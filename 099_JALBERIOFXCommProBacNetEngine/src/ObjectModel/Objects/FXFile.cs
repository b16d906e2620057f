/*
 * Wraps a BACnet File object for the FX engine. The constructor copies a template's property
 * values onto this instance and collects them into a property list, then hands that list and four
 * procedures to an FxObjectImp. Identity, naming, polling settings, event subscription and request
 * creation are all forwarded to that helper, so this class mainly owns the property list and a
 * failure flag. SetData adds one rule of its own: a present value must be 0 or 1.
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
    public class FXFile : File, ICommProObject, IObjectRequestProvider
    {
        /// <summary>
        /// The helper reads, sorts and indexes this same list in its constructor, so the list must
        /// be filled before the helper is created.
        /// </summary>
        VisitableList<BACnetProperty> _propertyList;
        FxObjectImp _privateImp;
        /// <summary>
        /// Starts true, and SetData only ever sets it to true; nothing here clears it except the
        /// public setter.
        /// </summary>
        bool _failureState = true;

        public FXFile(BACnetObject Template)
        {
            _propertyList = new VisitableList<BACnetProperty>();
            // Each public property of the template's runtime type is read from the template and
            // written onto this instance. Its value is also cast to BACnetProperty and added to
            // the list, so every such property must hold a BACnetProperty.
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

            // The helper subscribes to each returned procedure's data event, which is how
            // value-change notifications reach this object's subscribers.
            Hashtable procedureList = ObjectProcedureMaker.Instance().MakeProcedures(neededProcedureList);

            _privateImp = new FxObjectImp(this, procedureList);
        }

        #region Interface ICommProObject

        /// <summary>
        /// Handlers are stored on the helper, which raises the event with this object as sender
        /// when one of its procedures reports received data.
        /// </summary>
        public event ObjectValueChangedHandler ObjectValueChangedEvent
        {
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
            // The helper starts at 5. Reads return the last value set other than 101, so setting
            // 101 does not change what is read back.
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
            get { return _privateImp[id]; }
        }

        #endregion

        public void SetData(int id, string pValue)
        {
            switch (id)
            {
                // A present value is accepted only when it parses to 0 or 1. "1" is stored, while
                // "2" sets the failure flag. Text like "x", or a number too large for Int32,
                // throws inside the try and also sets the flag. A null string converts to 0 and is
                // passed on.
                case (int)eBACnetPropertyIdentifier.PresentValue:
                    try
                    {
                        Int32 number = Convert.ToInt32(pValue);
                        if (number == 0 || number == 1)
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
                // Every other property goes straight to the helper without any check.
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
