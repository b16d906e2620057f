/*
 * Describes one LON device profile: its network variables, configuration properties, functional
 * blocks, program ID, capabilities, location and self-documentation strings, and its plugin mode.
 * Lookups by key or by name scan the functional block list in order and return the first match or
 * null, while index and primary-block queries go to the list itself. The heartbeat, min-send-time
 * and tuning lookups each build a new LONProfileHelper over this profile with SI units and cast
 * its result to LONNetworkTuningCP. Synchronize passes the profile and an application to a
 * synchronizer, which is a new LONSynchronizer by default.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Utilities.Cloning;
using JALBERIO.Common.Application;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.Profiles.LON
{
	[Serializable]
	public class LONProfile : ILONProfile
	{
		// Required for LNS handling when the NV is to be unbound
		public const string NV_FILE_REQUEST_TYPE_INDEX = "73";
		public const string NV_FILE_STATUS_TYPE_INDEX = "74";
		public const string NV_FILE_POSITION_TYPE_INDEX = "90";
		public const string NV_OBJ_REQUEST_TYPE_INDEX = "92";
		public const string NV_OBJ_STATUS_TYPE_INDEX = "93";
		public const string NV_SNVT_ADDRESS_TYPE_INDEX = "114";

		private string						m_strCpUserFile;
		private ILONProgramID				m_oLONProgramID;
		private bool						m_bHasMinSendTime;
		private eLONPluginMode				m_ePluginMode;
		private ILONDeviceCaps				m_oDeviceCapabilities;
		/// <summary>
		/// Both strings start empty rather than null.
		/// </summary>
		private string				m_strDeviceLocation				= "";
		private string				m_strDeviceSelfDoc				= "";
		/// <summary>
		/// These collections are created with the object and have getters only, so callers change
		/// their contents in place rather than replacing them.
		/// </summary>
		private ILONFunctionalBlockList			m_oFunctionalBlockList			= new LONFunctionalBlockList();
		private IList<ILONNetworkCP>			m_oCPItemList					= new List<ILONNetworkCP>();
		private IList<ILONNetworkNV>			m_oNVtemList					= new List<ILONNetworkNV>();

		#region SISD
		/// <summary>
		/// Total size in bytes for SD header (1B SD version, 4B firmware revision, 1B number of NVs)
		/// </summary>
		public const uint SISD_HDR_SIZE = 1 + 4 + 1;

		/// <summary>
		/// Total size in bytes for SISD NV description arrays (1B SD-string-terminator-NPT-number-of-fblocks,
		/// 1B length-of-SD-string).
		/// </summary>
		public const uint SISD_NV_DESCR_ENTRY_SIZE = 1 + 1;

		/// <summary>
		/// Size in bytes of the optional SISD extended bitmask.
		/// </summary>
		public const uint SISD_EXT_BITMASK_SIZE = 1;

		#endregion


		#region CPFile format 2
		/// <summary>
		/// Sizes in bytes of the fixed parts of a format-2 CP file: its header, its self-doc
		/// delimiter and its tail.
		/// </summary>
		public const uint CPFILE2_HEADER_SIZE = 4;
		public const uint CPFILE2_SELFDOC_DELIM_SIZE = 1;
		public const uint CPFILE2_TAIL_SIZE = 4;
		#endregion



		#region -> Constructors ----------------------------------
		// Parameterless constructor
		public LONProfile() {}
		/// <summary>
		/// Only the plugin mode is set here; references such as ProgramID and DeviceCapabilities
		/// stay null until they are assigned.
		/// </summary>
		public LONProfile(eLONPluginMode ePluginMode)
		{
			m_ePluginMode = ePluginMode;
		}
		#endregion

		#region ICloneable Members
		public object Clone()
		{
			return CloningUtility.Clone<ILONProfile>(this);
		}
		#endregion

		#region -> Properties ------------------------------------
		public IList<ILONNetworkNV> NVItems
		{
			get { return m_oNVtemList; }
		}
		
		public IList<ILONNetworkCP> CPItems
		{
			get { return m_oCPItemList; }
		}

		public string CPUserFile
		{
			get { return m_strCpUserFile; }
			set { m_strCpUserFile = value; }
		}

		public string DeviceLocation
		{
			get { return m_strDeviceLocation; }
			set { m_strDeviceLocation = value; }
		}

		public string DeviceSelfDoc
		{
			get { return m_strDeviceSelfDoc; }
			set { m_strDeviceSelfDoc = value; }
		}

		public ILONFunctionalBlockList FunctionalBlocks
		{
			get { return m_oFunctionalBlockList; }
		}

		public bool HasMinSendTime
		{
			get { return m_bHasMinSendTime; }
			set { m_bHasMinSendTime = value; }
		}

		public ILONDeviceCaps	DeviceCapabilities
		{
			get	{ return m_oDeviceCapabilities;	}
			set	{ m_oDeviceCapabilities = value; }
		}

		public ILONProgramID ProgramID
		{
			get { return m_oLONProgramID; }
			set { m_oLONProgramID = value; }
		}

		public eLONPluginMode	PluginMode
		{
			get { return m_ePluginMode; }
			set { m_ePluginMode = value; }
		}

		#endregion
		#region ISynchronizableProtocolProfile<IApplication> Members
		public void Synchronize(IApplication data)
		{
			// A new LONSynchronizer is made on each call; use the other overload to supply a
			// different synchronizer.
			Synchronize(data, new LONSynchronizer());
		}

		public void Synchronize(IApplication data, IProtocolSynchronizer<IApplication> synchronizer)
		{
			synchronizer.Synchronize(this, data);
		}
		#endregion
		#region IProtocolProfile Members
		/// <summary>
		/// This is an explicit implementation so that the public Type property can return
		/// eLONProfileType; read through IProtocolProfile, the answer is always LON.
		/// </summary>
		eProtocolProfiles IProtocolProfile.Type
		{
			get { return eProtocolProfiles.LON; }	    
		}
		#endregion

		/// <summary>
		/// The mapping mode (FastMap, FixedMap, BackwardCompatibility), kept in PluginMode.
		/// </summary>
		public eLONProfileType Type
		{
			// The casts go by underlying value, so Type and PluginMode share one field, and no
			// range check is made: a value with no named counterpart in the other enum passes
			// through unchanged.
			get { return (eLONProfileType)m_ePluginMode; }
			set { m_ePluginMode = (eLONPluginMode)value; }
		}
		#region -> Protected/Private Members ---------------------
		//Returns the Function Block it if it finds it, null if it doesn't

		public ILONFunctionalBlock GetFunctionalBlockFromKey(long key)
		{
			// This is a linear scan, so if two blocks share a key, the first one in list order is
			// returned.
			foreach (ILONFunctionalBlock fblock in m_oFunctionalBlockList)
			{
				if (fblock.Key == key)
				{
					return fblock;
				}
			}
			return null;
		}

		public ILONFunctionalBlock GetPrimaryFunctionalBlock()
		{
			return m_oFunctionalBlockList.GetPrimaryFunctionalBlock();
		}

		public int GetFunctionalBlockIndex(long key)
		{
			return m_oFunctionalBlockList.GetFunctionalBlockIndex(key);
		}

		public LONNetworkTuningCP GetReceiveHeartBeatVariable()
		{
			// A new helper is made on each call, always with the SI measure system; the cast
			// throws InvalidCastException if the helper returns a non-null ILONTuningCP of another
			// type.
			return (LONNetworkTuningCP)new LONProfileHelper(this, JALBERIO.Common.UoM.eMeasureSystem.SI).GetReceiveHeartBeatVariable();
		}

		public LONNetworkTuningCP GetSendHeartBeatVariable()
		{
			return (LONNetworkTuningCP)new LONProfileHelper(this, JALBERIO.Common.UoM.eMeasureSystem.SI).GetSendHeartBeatVariable();
		}

		public LONNetworkTuningCP GetMinSendTimeVariable()
		{
			return (LONNetworkTuningCP)new LONProfileHelper(this, JALBERIO.Common.UoM.eMeasureSystem.SI).GetMinSendTimeVariable();
		}

		public LONNetworkTuningCP GetTuningNetworkItemFromName(string name)
		{
			return (LONNetworkTuningCP)new LONProfileHelper(this, JALBERIO.Common.UoM.eMeasureSystem.SI).GetTuningNetworkItemFromName(name);
		}

		public List<LONNetworkTuningCP> GetLONNetworkTuningCPList()
		{
			// Copies the helper's list and then casts each entry, so any entry that is not a
			// LONNetworkTuningCP throws InvalidCastException.
			return new List<ILONTuningCP>(new LONProfileHelper(this, JALBERIO.Common.UoM.eMeasureSystem.SI).GetLONNetworkTuningCPList()).ConvertAll(cp => (LONNetworkTuningCP)cp);
		}

		public bool IsValid(ref string strReason, ref LONProfileValidator oValidator)
		{
			// Replaces the caller's oValidator with a new one so it can be inspected afterwards;
			// strReason is written only on failure, so on success it keeps the caller's value.
			oValidator = new LONProfileValidator(this);
			bool bValid = oValidator.IsValid();
			if (!bValid) strReason = oValidator.GetErrorMessage();
			return bValid;
		}

		public ILONFunctionalBlock GetFunctionalBlockFromName(string name)
		{
			foreach (ILONFunctionalBlock fblock in m_oFunctionalBlockList)
			{
				// String == compares ordinally and is case-sensitive; the first match wins.
				if (fblock.Name == name)
				{
					return fblock;
				}
			}
			return null;
		}
		#endregion
	}
}
