#region Using Directives
using System;
using System.Collections.Generic;

using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.ConfiguarableMethod;
using JALBERIO.Common.Network;

using JALBERIO.BACnet.Core;
#endregion

namespace JALBERIO.FX.Profiles.BACnet
{
	/// <summary>
	/// Main class to manipulate BACnet objects.
	/// </summary>
	[Serializable]
	class BACnetProfile : IBACnetProfile, ISynchronizableProtocolProfile<IApplication>, IProtocolProfile, ICFMUnitOfMeasureSynchronizable, ICloneable
	{
		#region Privates Variables
		private const int MAX_OBJ_NAME_LEN = 20;
		private const int MAX_OBJ_DESC_LEN = 24;
		private eMeasureSystem _ms;
		private List<IFXBACnetObject> _objs = new List<IFXBACnetObject>();
		private eProtocolProfiles _protocolType = eProtocolProfiles.BACnet;
		#endregion
		#region Constructors
		/// <summary>
		/// Default Constructor
		/// </summary>
		/// <param name="ms">eMeasureSystem.</param>
		internal BACnetProfile(eMeasureSystem ms)
		{
			this._ms = ms;
		}
		#endregion
		#region Private Metods

		/// <summary>
		/// Gets the BACnet objects list.
		/// </summary>
		/// <value>The FXBACnet objects.</value>
		internal List<IFXBACnetObject> FXBACnetObjects
		{
			get
			{
				return this._objs;
			}
		}

		/// <summary>
		/// Determines if the object searched is included in a parent BACnet object.
		/// </summary>
		/// <param name="typeToSearch">eBACnetObjectTypes.</param>
		/// <param name="id">BACnet Identifier to search.</param>
		/// <param name="type">BACnet Type to search.</param>
		/// <returns>If the object is founded.</returns>
		internal bool BelongsToObject(eBACnetObjectTypes typeToSearch, int id, eBACnetObjectTypes type)
		{
			int objId;
			eBACnetObjectTypes objType;
			eBACnetPropertyIdentifier p;

			bool toReturn = false;

			foreach (IFXBACnetObject item in FXBACnetObjects)
			{
				
				if (item.Type == typeToSearch)
				{
					// Event enrollments point to their monitored object through the
					// object-property reference; the other parent types use the object-id
					// reference.
					if (typeToSearch == eBACnetObjectTypes.EventEnrollment)
					{
						p = eBACnetPropertyIdentifier.ObjectPropertyReference;
					}
					else
					{
						p = eBACnetPropertyIdentifier.ListOfObjectPropertyReferences;
					}

					objId = Convert.ToInt32(item.GetPropertyById(p).Value.Value);
					objType = ((FXBACnetObjectProperty)item.GetPropertyById(p)).ObjType;
					// A match needs both the id and the type, because ids are unique only within a
					// type.
					if (objId == id && objType == type)
					{
						toReturn = true;
						break;
					}
				}
			}
			return toReturn;
		}

		/// <summary>
		/// Assigns the unique name to a BACnet object.
		/// </summary>
		/// <param name="obj">Target BACnet object.</param>
		private void _assignUniqueNameToObject(IFXBACnetObject obj)
		{
			// The counter starts at 1 and is always appended, even when the bare name is free.
			// "AI" becomes "AI1", or "AI2" if "AI1" is taken.
			int cont = 1;
			bool isValid = true;
			string str = null;
			do
			{
				str = obj.Name + cont;
				isValid = _IsValidObjectName(str, obj);
				if (!isValid)
				{
					cont++;
				}
			} while (!isValid);
			obj.GetPropertyById(eBACnetPropertyIdentifier.ObjectName).Value.Value = str;
		}

		/// <summary>
		/// Assigns the unique identifier to a BACnet object.
		/// </summary>
		/// <param name="obj">Target BACnet object.</param>
		private void _assignUniqueIdentifierToObject(IFXBACnetObject obj)
		{
			// Picks the lowest free identifier for this object type, starting at 0. Other types do
			// not block a value.
			int cont = 0;
			bool isValid = true;
			do
			{
				isValid = _IsValidObjectIdentifier(cont, obj.Type);
				if (!isValid)
				{
					cont++;
				}
			}

			while (!isValid);
			obj.GetPropertyById(eBACnetPropertyIdentifier.ObjectIdentifier).Value.Value = cont.ToString();
		}

		/// <summary>
		/// Determines whether the specified name is valid.
		/// </summary>
		/// <param name="name">Name.</param>
		/// <param name="obj">Calling BACnet Object.</param>
		/// <returns>Whether the specified name is valid.</returns>
		private bool _IsValidObjectName(string name, IFXBACnetObject obj)
		{
			foreach (IFXBACnetObject item in FXBACnetObjects)
			{
				// The object itself is skipped, so keeping an object's current name counts as
				// valid.
				if (item.Name == name && item != obj)
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Determines whether the specified identifier is valid.
		/// </summary>
		/// <param name="id">Object Identifier.</param>
		/// <param name="type">Object Type.</param>
		/// <returns>Whether the specified identifier is valid.</returns>
		private bool _IsValidObjectIdentifier(int id, eBACnetObjectTypes type)
		{
			foreach (IFXBACnetObject item in FXBACnetObjects)
			{
				// Identifiers must be unique only among objects of the same type; names must be
				// unique across all types.
				if (item.Identifier == id && item.Type == type)
				{
					return false;
				}
			}
			return true;	
		}

		#endregion
		#region IBACnetProfile Members
		List<IFXBACnetObject> IBACnetProfile.FXBACnetObjs
		{
			get { return this._objs; }
		}

		IFXBACnetObject IBACnetProfile.AddObject(IFXBACnetObject obj)
		{
			// The identifier and name are assigned before the object is added to the list, so the
			// checks compare it only against objects already present.
			this._assignUniqueIdentifierToObject(obj);
			this._assignUniqueNameToObject(obj);
			this.FXBACnetObjects.Add(obj);
			return obj;
		}

		bool IBACnetProfile.RemoveObject(IFXBACnetObject obj)
		{
			bool b = false;
			try
			{
				// The mapping flag is cleared before the object leaves the list.
				obj.SetMappingFlag(false);
				this.FXBACnetObjects.Remove(obj);
				b = true;
			}
			catch (Exception e)
			{
				
				throw new Exception(e.Message);
				
			}
			return b;
		}

		/// <summary>
		/// Renames the specified object.
		/// </summary>
		/// <param name="name">New Name.</param>
		/// <param name="obj">Target BACnet object.</param>
		/// <returns>Whether rename has successfully completed.</returns>
		bool IBACnetProfile.RenameObject(string name, IFXBACnetObject obj)
		{
			// On a clash nothing changes and false is returned. The typed name field and the name
			// property are both set, so they stay the same.
			if (this._IsValidObjectName(name,obj))
			{
				((BACnetObject)obj).ObjectName.Value = name;
				obj.GetPropertyById(eBACnetPropertyIdentifier.ObjectName).Value.Value = name;
				return true;
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Updates the specified object.
		/// </summary>
		/// <param name="obj">Target BACnet object.</param>
		void IBACnetProfile.UpdateMappedObject(IFXBACnetObject obj)
		{
			IFXBACnetObject oAux = null;
			IFXBACnetItem item = null;
			IFXObjectInfo info = null;
			string objName = string.Empty;
			string objDesc = string.Empty;
			string objDescFirst = string.Empty;
			string preSuffix = string.Empty;
			bool isValid = false;
			bool isPrefix = false;
			bool isSuffix = false;
			int setLength = 0;
			int cont = 1;

			switch (obj.Type)
			{
				case eBACnetObjectTypes.AI:
				case eBACnetObjectTypes.AO:
				case eBACnetObjectTypes.BI:
				case eBACnetObjectTypes.BO:
					info = (((IFXBACnetItemProperty)obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).
						Item as IFXBACnetItemExt).ObjectInfo;
					objName = info.ObjectName;
					objDesc = info.ObjectName;
					break;
				case eBACnetObjectTypes.AV:
					item = ((IFXBACnetItemProperty)obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item;
					objName = item.Name;
					objDesc = objName;
					break;
				case eBACnetObjectTypes.BV:
				case eBACnetObjectTypes.MSV:
					item = ((IFXBACnetItemProperty)obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item;
					// Event enrollment is checked before schedule, so an object referenced by both
					// gets the "EE_" prefix and the name of the event's related item.
					if (BelongsToObject(eBACnetObjectTypes.EventEnrollment, obj.Identifier, obj.Type))
					{
						isPrefix = true;
						preSuffix = "EE_";
						objName = ((IFXBACnetEvent)item).RelatedItem.Name;
					}
					else if (BelongsToObject(eBACnetObjectTypes.Schedule, obj.Identifier, obj.Type))
					{
						isPrefix = true;
						preSuffix = "SCH_"; 
						objName = item.Name;
					}
					else
					{
						objName = item.Name;
					}
					objDesc = objName;
					break;
				case eBACnetObjectTypes.EventEnrollment:
					oAux = ((IFXBACnetObjectProperty)obj.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference)).BACnetObject;
					item = ((IFXBACnetItemProperty)oAux.GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item;
					objName = item.Name;
					objDesc = item.Name;
					break;
				case eBACnetObjectTypes.NotificationClass:
					// An ack-required value of 128 selects the "NC_AckRequired" name; any other
					// value gives "NC_AckNotRequired".
					if (Convert.ToInt32(obj.GetPropertyById(eBACnetPropertyIdentifier.AckRequired).Value.Value) == 128)
					{
						objName = "NC_AckRequired";
					}
					else
					{
						objName = "NC_AckNotRequired";
					}
					objDesc = objName;
					break;
				case eBACnetObjectTypes.Calendar:
					info = (((IFXBACnetItemExt)((IFXBACnetItemProperty)obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item).ObjectInfo);
					// A forward-reference value of 1 marks the calendar as holiday ("_Hday"); any
					// other value is treated as alternate.
					if(Convert.ToInt32(obj.GetPropertyById(eBACnetPropertyIdentifier.CalendarType).Value.Value)== 1)									
					{
						preSuffix = "_Hday";
					}else
					{
						preSuffix = "_Alt";
					}
					isSuffix = true;
					objName = info.ObjectName;
					objDesc = objName;
					break;
				case eBACnetObjectTypes.Schedule:
					info = (((IFXBACnetItemExt)((IFXBACnetItemProperty)obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item).ObjectInfo);					
					item = ((IFXBACnetItemProperty)obj.GetPropertyById(eBACnetPropertyIdentifier.WeeklySchedule)).Item;

					// The schedule is "_Alt" only when its weekly-schedule item is the alternate
					// event referenced by the scheduler info. A null item gives "_Nrml".
					if (item != null && item.Key == ((IFXSchedulerObjectInfo)info).RefAlternateEventKey)
					{
						preSuffix = "_Alt";
					}
					else
					{
						preSuffix = "_Nrml";
					}
					isSuffix = true;
					objName = info.ObjectName;
					objDesc = objName;
					break;
			}

			// Descriptions are capped at 24 characters in total, so the text is cut to leave room
			// for the prefix or suffix. With "_Alt" (4 characters), a 30-character source keeps 20
			// characters and ends at exactly 24.
			setLength = MAX_OBJ_DESC_LEN - preSuffix.Length;
			if (objDesc.Length > setLength)
			{
				objDescFirst = objDesc.Substring(0, setLength);
			}
			else
			{
				objDescFirst = objDesc;
			}

			// From here on, objDesc holds the candidate object name, not the description. Names
			// are capped at 20 characters, so with "SCH_" (4 characters) the source is cut to 16
			// before the prefix is added.
			setLength = MAX_OBJ_NAME_LEN - preSuffix.Length;
			if (objName.Length > setLength)
			{
				objDesc = objName.Substring(0, setLength);
			}
			else
			{
				objDesc = objName;
			}

			// Prefixes come only from the event-enrollment or schedule branches and suffixes only
			// from calendar or schedule objects, so at most one of these flags is set.
			if (isPrefix)
			{
				objDesc = preSuffix + objDesc;
				objDescFirst = preSuffix + objDescFirst;
			}
			else if (isSuffix)
			{
				objDesc = objDesc + preSuffix;
				objDescFirst = objDescFirst + preSuffix;
			}

			// Repeats until no other object in the list has this name. The counter is added to the
			// current candidate, staying ahead of a suffix, and each clash moves to the next
			// counter value.
			do
			{
				isValid = this._IsValidObjectName(objDesc, obj);
				if (!isValid)
				{
					int objLength = cont.ToString().Length;
					// When adding the counter would go past 20 characters, the same number of
					// characters is dropped first, so the name stays within the limit. With a
					// suffix, the characters are dropped just before the suffix, which stays at
					// the end.
					if (objDesc.Length + objLength > MAX_OBJ_NAME_LEN)
					{
						if (isSuffix)
						{
							objDesc = objDesc.Substring(0, objDesc.Length - preSuffix.Length - objLength) + cont.ToString() + preSuffix;
						}
						else
						{
							objDesc = objDesc.Substring(0, objDesc.Length - objLength) + cont.ToString();
						}
					}
					else
					{
						if (isSuffix)
						{
							objDesc = objDesc.Insert(objDesc.Length - preSuffix.Length,cont.ToString());
						}
						else
						{
							objDesc = objDesc + cont.ToString();
						}

					}
					cont++;
				}
			} while (!isValid);
			// The name gets the deduplicated value, while the description keeps the text from
			// before deduplication.
			obj.GetPropertyById(eBACnetPropertyIdentifier.ObjectName).Value.Value = objDesc;
			obj.GetPropertyById(eBACnetPropertyIdentifier.Description).Value.Value = objDescFirst;
		}

		/// <summary>
		/// Gets the specified object.
		/// </summary>
		/// <param name="id">Object Identifier.</param>
		/// <param name="type">Object Type.</param>
		/// <returns></returns>
		IFXBACnetObject IBACnetProfile.GetObject(int id, eBACnetObjectTypes type)
		{
			foreach (IFXBACnetObject item in this._objs)
			{
				if (item.Identifier == id && item.Type == type)
				{
					return item;
				}
			}
			return null;
		}

		/// <summary>
		/// Changes the object identifier.
		/// </summary>
		/// <param name="id">New Identifier.</param>
		/// <param name="obj">Target BACnet object.</param>
		/// <returns>Whether the specified identifier is valid.</returns>
		bool IBACnetProfile.ChangeObjectIdentifier(int id, IFXBACnetObject obj)
		{
			// The identifier is checked within the object's own type. Both the typed identifier
			// field and the identifier property are written.
			if (_IsValidObjectIdentifier(id, obj.Type))
			{
				((BACnetObject)obj).ObjectIdentifier.Value = id.ToString();
				obj.GetPropertyById(eBACnetPropertyIdentifier.ObjectIdentifier).Value.Value = id.ToString();
				return true;
			}
			else
			{
				return false;
			}

		}

		/// <summary>
		/// Generates the documentation.
		/// </summary>
		/// <param name="appName">Application Name.</param>
		/// <param name="fileName">Name of file.</param>
		void IBACnetProfile.GenerateDocumentation(string appName, string fileName)
		{
			new Documentation.DocumentationBuilder().Write(this, appName, fileName);
		}

		/// <summary>
		/// Gets the measure system used to 
		/// create the special data for this profile.
		/// </summary>
		eMeasureSystem IBACnetProfile.MeasureSystem
		{
			get { return this._ms; }
		}

		/// <summary>
		/// Gets the BACnetProfile clone.
		/// </summary>
		/// <value>The IBACnetProfile.</value>
		IBACnetProfile IBACnetProfile.Clone
		{
			get { return (IBACnetProfile)this.Clone(); }
		}
		#endregion


		#region ISynchronizableProtocolProfile<IApplication> Members

		/// <summary>
		/// Syncronizes the specified data.
		/// </summary>
		/// <param name="data">IApplication.</param>
		public void Synchronize(IApplication data)
		{
			// A new BACnetProfileManager is created for each call; use the overload to supply a
			// different synchronizer.
			this.Synchronize(data, new BACnetProfileManager());
		}

		/// <summary>
		/// Syncronizes the specified data.
		/// </summary>
		/// <param name="data">IApplication.</param>
		/// <param name="synchronizer">IProtocolSynchronizer<IApplication>.</param>
		public void Synchronize(IApplication data, IProtocolSynchronizer<IApplication> synchronizer)
		{
			synchronizer.Synchronize(this, data);
		}

		/// <summary>
		/// Gets the type of the protocol.
		/// </summary>
		/// <value>The type of the protocol.</value>
		public eProtocolProfiles Type
		{
			get
			{
				return this._protocolType;
			}
		}

		#endregion
		#region ICFMUnitOfMeasureSynchronizable Members

		/// <summary>
		/// Synchronizes the on UOM measure changing.
		/// </summary>
		/// <param name="uom">eMeasureSystem.</param>
		public void SynchronizeOnUomMeasureChanging(eMeasureSystem uom)
		{
			// The new measurement system is stored first, so later readers of MeasureSystem see
			// it. Only objects that implement IUoMDependentObject have their unit changed.
			this._ms = uom;
			foreach (BACnetObject item in this.FXBACnetObjects)
			{
				if (item is IUoMDependentObject)
				{
					(item as IUoMDependentObject).SetUnitOfMeausure(uom);
				}
			}
		}
		#endregion

		#region ICloneable Members

		/// <summary>
		/// Clones this instance.
		/// </summary>
		/// <returns>BACnetProfile.</returns>
		public object Clone()
		{
			return JALBERIO.Utilities.Cloning.CloningUtility.Clone(this);
		}
		#endregion
	}
}
