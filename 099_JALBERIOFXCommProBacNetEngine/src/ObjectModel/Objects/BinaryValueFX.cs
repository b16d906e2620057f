/*
 * Wraps a BACnet binary value for the polling engine in the same way as the other binary wrappers.
 * The constructor copies each public template property onto this instance and into a list, builds
 * the explore, write and poll procedures, and hands them to an FxObjectImp helper, to which most
 * members delegate. Unlike the other binary wrappers, SetData screens the present value. It
 * forwards only the integers 0 and 1, and marks the object as failed for any other number or for
 * unparsable input. Every other property id goes through unchecked.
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
	public class BinaryValueFX : BinaryValue, ICommProObject, IPollableItem, IObjectRequestProvider
	{
		private VisitableList<BACnetProperty> _propertyList;
		/// <summary>
		/// Helper that receives forwarded calls, including accepted present values from SetData.
		/// </summary>
		private FxObjectImp _privateImp;
		/// <summary>
		/// Set to true here on construction and by SetData on rejected input. SetData never clears
		/// it.
		/// </summary>
		private bool _failureState = true;

		#region Constructor
		public BinaryValueFX(BACnetObject Template)
		{
			this._propertyList = new VisitableList<BACnetProperty>();

			PropertyInfo[] ArrayPropertyInfo = Template.GetType().GetProperties();

			foreach (PropertyInfo info in ArrayPropertyInfo)
			{
				// Copies each template value by reflection. A property that this object cannot set
				// makes SetValue throw.
				info.SetValue(this, info.GetValue(Template, null), null);
				// A null value becomes a null list entry, and a value of another type makes the
				// cast throw.
				_propertyList.Add((BACnetProperty)info.GetValue(Template, null));
			}

			//Add Type of procedures to perform on ObjectIstance
			List<ProcedureType> ListOfObjectProc = new List<ProcedureType>();
			ListOfObjectProc.Add(ProcedureType.ReadExplore);
			ListOfObjectProc.Add(ProcedureType.ReadExploreLight);
			ListOfObjectProc.Add(ProcedureType.WriteProperty);
			ListOfObjectProc.Add(ProcedureType.ReadOnPoll);

			Hashtable ProcedureCollection = ObjectProcedureMaker.Instance().MakeProcedures(ListOfObjectProc);

			//Init privateImp
			this._privateImp = new FxObjectImp(this, ProcedureCollection);
			// Executed after the copy, so the template's texts are replaced by empty strings on
			// this object.
			this.InactiveText.Value = string.Empty;
			this.ActiveText.Value = string.Empty;
		}

		#endregion

		#region Event Methods
		/// <summary>
		/// Handlers are kept by the helper, so it is the one that raises the event.
		/// </summary>
		public event ObjectValueChangedHandler ObjectValueChangedEvent
		{
			//Obtain The subscriber to ObjectValueChangedEvent from FxObjectImp
			add { this._privateImp.ObjectValueChangedEvent += value; }
			remove { this._privateImp.ObjectValueChangedEvent -= value; }
		}
		#endregion

		#region ICommProObject Implementation
		/// <summary>
		/// The static type BinaryValueFX decides which Visit overload is called.
		/// </summary>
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

		public IController Owner
		{
			set { _privateImp.Owner = value; }
			get { return _privateImp.Owner; }
		}

		public bool IsExplored
		{
			get { return _privateImp.IsExplored; }
			set { _privateImp.IsExplored = value; }
		}
		#endregion

		#region Properties
		public VisitableList<BACnetProperty> Properties
		{
			get { return this._propertyList; }
		}

		// Gets The Property using its enumeration ID.
		public BACnetProperty this[eBACnetPropertyIdentifier id]
		{
			// Answered by the helper, not by scanning the Properties list.
			get { return _privateImp[id]; }
		}

		//A present value other than 0 or 1 is not written and marks the object as failed.
		public void SetData(int id, string pValue)
		{
			// Only the present value id is screened; any other id falls to the default branch
			// unchanged.
			switch (id)
			{
				case (int)eBACnetPropertyIdentifier.PresentValue:
					int l_PresentValue;
					try
					{
						// Convert.ToInt32 returns 0 for a null string, so null is forwarded as
						// valid. Surrounding whitespace and a sign are accepted too, so " 1 " or
						// "+1" passes, and the original string rather than the parsed number is
						// passed on.
						l_PresentValue = Convert.ToInt32(pValue);
						if (l_PresentValue == 0 || l_PresentValue == 1)
						{
							_privateImp.SetData(id, pValue);
						}
						else
						{
							// For example, "2" parses to 2 and is dropped without reaching the
							// helper. A later valid value does not reset the flag.
							this._failureState = true;
						}

					}
					catch (Exception)
					{
						// Input like "1.5" or "on" throws FormatException, and a number beyond
						// Int32 throws OverflowException. An exception from the helper's SetData
						// is also caught here, so it marks failure instead of propagating.
						this._failureState = true;
					}
					break;

				default:
					_privateImp.SetData(id, pValue);
					break;
			}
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
