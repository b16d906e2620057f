/*
 * Wraps a BACnet device object for the polling engine. The constructor copies each public property
 * of a template onto this instance and into a visitable list, builds the explore, write and poll
 * procedures through the shared maker, and creates an FxObjectImp with them and this object. Most
 * members then delegate to that helper, which keeps identifier, name, type, owner, exploration
 * state, polling rate, counter, subscribers and request creation. Only the failure flag and the
 * property list are stored here. No text properties are cleared after the copy.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.Collections.Generics;
using System.Reflection;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects
{
	public class FxDevice : Device, ICommProObject, IPollableItem,  IObjectRequestProvider
	{
		/// <summary>
		/// Assigned last in the constructor and used by most members.
		/// </summary>
		private FxObjectImp _privateImp;
		private VisitableList<BACnetProperty> _propertyList;
		/// <summary>
		/// True from creation until a caller sets FailureState to false.
		/// </summary>
		private bool _failureState = true;

		#region Constructor
		public FxDevice(BACnetObject Template)
		{
			this._propertyList = new VisitableList<BACnetProperty>();

			PropertyInfo[] ArrayPropertyInfo = Template.GetType().GetProperties();

			foreach (PropertyInfo info in ArrayPropertyInfo)
			{
				// Copies each template value by reflection under the same property name. SetValue
				// throws if this object cannot take that property.
				info.SetValue(this, info.GetValue(Template, null), null);
				// Null values are kept as null entries, and values that are not BACnetProperty
				// throw on the cast.
				_propertyList.Add((BACnetProperty)info.GetValue(Template, null));
			}

			//Add Type of procedures to perform on ObjectIstance
			List<ProcedureType> ListOfObjectProc = new List<ProcedureType>();
			ListOfObjectProc.Add(ProcedureType.ReadExplore);
			ListOfObjectProc.Add(ProcedureType.ReadExploreLight);
			ListOfObjectProc.Add(ProcedureType.WriteProperty);
			ListOfObjectProc.Add(ProcedureType.ReadOnPoll);
			
			// The table is kept only inside the helper.
			Hashtable ProcedureCollection = ObjectProcedureMaker.Instance().MakeProcedures(ListOfObjectProc);

			//Init privateImp
			this._privateImp = new FxObjectImp(this, ProcedureCollection);
		}

		#endregion

		#region Event Methods
		/// <summary>
		/// The helper holds the delegate list and raises the event.
		/// </summary>
		public event ObjectValueChangedHandler ObjectValueChangedEvent
		{
			//Obtain The subscriber to ObjectValueChangedEvent from FxObjectImp
			add { this._privateImp.ObjectValueChangedEvent += value; }
			remove { this._privateImp.ObjectValueChangedEvent -= value; }
		}
		#endregion

		#region ICommProObject Implementation
		public void Accept(IVisitor visitor)
		{
			// Visit is resolved against the static type FxDevice.
			visitor.Visit(this);
		}

		public bool FailureState
		{
			get { return _failureState; }
			set { _failureState = value; }
		}
		#endregion

		#region IPollableItem Implemenetation
		public double PollingRate
		{
			get { return _privateImp.PollingRate; }
			set { _privateImp.PollingRate = value; }
		}

		public int Counter
		{
			get { return _privateImp.Counter; }
			set { _privateImp.Counter = value; }
		}
		#endregion

		#region Methods
		public int BACnetObjectIdentifier()
		{
			return _privateImp.Identifier();
		}

		public string UniqueIdentifier()
		{
			return _privateImp.UniqueIdentifier();
		}

		public string Name()
		{
			return _privateImp.Name();
		}

		public eBACnetObjectTypes Type()
		{
			return _privateImp.Type();
		}
		
		public bool IsExplored
		{
			get { return _privateImp.IsExplored; }
			set { _privateImp.IsExplored = value; }
		}

		public IController Owner
		{
			set { _privateImp.Owner = value; }
			get { return _privateImp.Owner; }
		}
		#endregion

		#region Properties
		/// <summary>
		/// The same list instance is returned each time, so caller edits persist.
		/// </summary>
		public VisitableList<BACnetProperty> Properties
		{
			get { return this._propertyList; }
		}

		// Gets The Property using its enumeration ID.
		public BACnetProperty this[eBACnetPropertyIdentifier id]
		{
			// Comes from the helper and does not consult the Properties list.
			get { return _privateImp[id]; }
		}

		public void SetData(int id, string pValue)
		{
			// Forwarded unchecked for every id.
			_privateImp.SetData(id, pValue);
		}

		#region IObjectRequestProvider Members
		public WorkerRequest CreateObjectReadRequest(int priority, ReadProcedureType readType)
		{
			return _privateImp.CreateObjectReadRequest(priority, readType);
		}

		public WorkerRequest CreateObjectWriteRequest(int priority)
		{
			return _privateImp.CreateObjectWriteRequest(priority);
		}
		#endregion

		#endregion
	}
}
