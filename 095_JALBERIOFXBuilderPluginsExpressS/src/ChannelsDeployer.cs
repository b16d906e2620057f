/*
 * Assigns analog and digital input and output hardware objects to channels on a selected device
 * and its I/O modules (IOMs). DeployChannels moves the requested number of objects of each type
 * from the device onto IOMs. pRemapChannels then gives each object a free channel number, using
 * the per-location counters in m_numChannels. pResetChannelCounters must build those counters
 * before any remapping. GetScanningChannels picks which channel list an object may draw from,
 * based on its localization and destination type. CreateInnerIOMStructure then lists each IOM's
 * objects in groups of eight, and Memento snapshots and restores object placement around these
 * steps.
 */
namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
	using System;
	using System.Collections.Generic;

	using JALBERIO.Common.Objects;
	using JALBERIO.Common.Application;
	using JALBERIO.Common.Devices;
	using JALBERIO.Common.Types;
	using JALBERIO.Utilities;
	using JALBERIO.Utilities.Collections.Generics;

	using JALBERIO.FXBuilder.Express.Server.HwObjects;
	using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;

	public class ChannelsDeployer
	{
		/// <summary>
		/// Snapshot of each hardware object's localization and external index, plus the selected
		/// device/IOM couple. Store must run before Restore, because Restore reads the maps that
		/// Store creates.
		/// </summary>
		public class Memento
		{
			private DeviceIOMCouple m_storedIOM;
			private Dictionary<BaseHwObj,eObjectLocalization> m_LocalizionsMap;
			private Dictionary<BaseHwObj,int> m_ExternalIndexesMap;

			public void Store( ExpressContext oContext )
			{
				m_LocalizionsMap = new Dictionary<BaseHwObj,eObjectLocalization>();
				m_ExternalIndexesMap = new Dictionary<BaseHwObj,int>();
				m_storedIOM = oContext.SelectedDeviceIOM;

				pStore( oContext.HwObjectContainer.AIs );
				pStore( oContext.HwObjectContainer.AOs );
				pStore( oContext.HwObjectContainer.DIs );
				pStore( oContext.HwObjectContainer.DOs );
			}

			/// <summary>
			/// Objects added to the lists after Store have no map entry, so the indexer in pReStore
			/// throws KeyNotFoundException for them.
			/// </summary>
			public void Restore( ExpressContext oContext )
			{
				pRefresh();

				oContext.SelectedDeviceIOM = m_storedIOM;

				pReStore( oContext.HwObjectContainer.AIs );
				pReStore( oContext.HwObjectContainer.AOs );
				pReStore( oContext.HwObjectContainer.DIs );
				pReStore( oContext.HwObjectContainer.DOs );
			}

			private void pReStore( System.Collections.IEnumerable objList )
			{
				eObjectLocalization lastLocalization;
				int lastExternalIndex;
				JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> hwChannels;

				foreach ( BaseHwObj obj in objList )
				{
					lastExternalIndex = m_ExternalIndexesMap[ obj ];
					lastLocalization = m_LocalizionsMap[ obj ];

					// With no stored couple, the localization is restored with a null channel
					// list. Otherwise the channels come from the device itself, or from the IOM at
					// the stored external index.
					hwChannels = null;
					if ( m_storedIOM != null )
					{
						if ( lastLocalization == eObjectLocalization.Device )
						{
							hwChannels = m_storedIOM.FxDevice.SupportedChannels;
						}
						else
						{
							hwChannels = m_storedIOM.IOMs[ lastExternalIndex ].SupportedIOMChannels;
						}
					}

					obj.ExternalIndex = lastExternalIndex;
					obj.SetLocalization( lastLocalization , hwChannels );
				}
			}

			/// <summary>
			/// Each call to Store makes fresh maps, so only the latest snapshot is kept. An object
			/// present in more than one of the four lists makes Dictionary.Add throw.
			/// </summary>
			private void pStore( System.Collections.IEnumerable objList )
			{
				foreach ( BaseHwObj obj in objList )
				{
					m_LocalizionsMap.Add( obj , obj.Localization );
					m_ExternalIndexesMap.Add( obj , obj.ExternalIndex );
				}
			}

			/// <summary>
			/// Replaces both maps with new dictionaries that hold the same entries.
			/// </summary>
			private void pRefresh()
			{
				m_LocalizionsMap = new Dictionary<BaseHwObj, eObjectLocalization>( m_LocalizionsMap );
				m_ExternalIndexesMap = new Dictionary<BaseHwObj, int>( m_ExternalIndexesMap );
			}
		}

		/// <summary>
		/// Orders channels by ascending ChannelNumber.
		/// </summary>
		public class ChannelComparer : IComparer<IChannel>
		{
			public int Compare( IChannel x , IChannel y )
			{
				return x.ChannelNumber.CompareTo( y.ChannelNumber );
			}
		}

		private ExpressContext m_Context;
		/// <summary>
		/// Next channel number to try, keyed first by location (0 for the device, then one slot per
		/// IOM) and then by object type. pResetChannelCounters rebuilds it, and
		/// pGetValidChannelNumber advances it.
		/// </summary>
		private Dictionary<int, Dictionary<eObjectType,int>> m_numChannels;

		public ChannelsDeployer( ExpressContext oContext )
		{
			m_Context = oContext;
		}


		/// <summary>
		/// Requires a selected couple. The counters get one slot per IOM plus one for the device,
		/// and channel usage is cleared. Each non-empty list is then deployed with the count of
		/// objects the couple requests as external for that type; an empty list is skipped, so it
		/// is not remapped here.
		/// </summary>
		public void DeployChannels()
		{
			DeviceIOMCouple device = m_Context.SelectedDeviceIOM;

			DeviceIOMCouple.IOMChannelRequest dataTotalExt = device.ExternalChannelRequest;

			pResetChannelCounters( device.NumberOfIOM + 1 );
			HwObjectsContainer all = m_Context.HwObjectContainer;

			device.ResetChannelUsage();

			if ( all.AIs.Count > 0 )
			{
				pDeploy( eObjectType.AI , dataTotalExt.AI , dataTotalExt.SetupToIOM , all.AIs , device.IOMs );
			}

			if ( all.AOs.Count > 0 )
			{
				pDeploy( eObjectType.AO , dataTotalExt.AO , dataTotalExt.SetupToIOM , all.AOs , device.IOMs );
			}

			if ( all.DIs.Count > 0 )
			{
				pDeploy( eObjectType.DI , dataTotalExt.DI , dataTotalExt.SetupToIOM , all.DIs , device.IOMs );
			}

			if ( all.DOs.Count > 0 )
			{
				pDeploy( eObjectType.DO , dataTotalExt.DO , dataTotalExt.SetupToIOM , all.DOs , device.IOMs );
			}
		}


		/// <summary>
		/// Searches the selected device, or the platform's generic device when none is selected,
		/// for a hardware type named "AIFanSetup". If several match, the last one wins. The result
		/// is null if nothing matches or if the match is not an IEnumType.
		/// </summary>
		internal IEnumType GetFanSetupType()
		{
			IEnumType ret = null;

			IDevice dev = m_Context.PlatformGenericDevice.FxDevice;
			if ( m_Context.SelectedDeviceIOM != null )
			{
				dev = m_Context.SelectedDeviceIOM.FxDevice;
			}

			foreach ( IType t in dev.HardwareEnumTypeList )
			{
				if ( t.Name == "AIFanSetup" )
				{
					ret = t as IEnumType;
				}
			}

			return ret;
		}

		/// <summary>
		/// Fills the IOM at currIndex until it has no free channel of the object's destination
		/// type, then steps to the next IOM. Objects whose first setup matches an external setup
		/// entry are placed first and marked IOM-fixed. The rest of the requested count is taken
		/// from movable device objects. Each call ends by remapping the channel numbers of the
		/// whole list.
		/// </summary>
		private void pDeploy(eObjectType objectType , int numberOfExternalObj , List<HwConfigurationFilter.ExternalSetupInfo> externalSetup , System.Collections.IEnumerable oHwObjList , JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IOMApplicationModel> usableIOMs)
		{
			int moved = 0;
			int currIndex = 0;

			// We can't go changing the objects we don't want moved. So we just mark them not to be moved.
			m_Context.SelectedDeviceIOM.GetUnmoveableObjects( oHwObjList );

			if ( numberOfExternalObj > 0)
			{
				IOMApplicationModel iom = usableIOMs[currIndex];
				

				//Put external setup objects in IOM
				if (externalSetup.Count > 0)
				{
					// Each object placed here counts toward numberOfExternalObj through moved,
					// which shrinks the second pass.
					foreach (BaseHwObj obj in oHwObjList)
					{
						IEnumValue currentSetup = obj.GetSetup( 0 );
						HwConfigurationFilter.ExternalSetupInfo info = externalSetup.Find( delegate( HwConfigurationFilter.ExternalSetupInfo ei ) { return ei.Id == currentSetup.ToState().Value; } );

						//only objects which are possibly connected to IOM
						if (info.ChannelType != eChannelType.None) //no virtual can & scratch pad e.g.
						{
							if (iom.GetFreeChannels( obj.IOMDestinationChannel ) == 0)
							{
								currIndex++;
								iom = usableIOMs[currIndex];
							}
							iom.UseChannel( obj.IOMDestinationChannel );
							
							obj.ExternalIndex = currIndex;
							obj.SetLocalization( eObjectLocalization.IOM , iom.SupportedIOMChannels );
							obj.IsIOMFixed = true;
							moved++;
						}
					}
				}

				// Only objects still on the device and not device-fixed are candidates. After
				// sorting, the loop takes the last (requested − moved) of them; for example, 10
				// candidates, 4 requested and 1 already moved gives indexes 7, 8 and 9.
				List<BaseHwObj> candidatesList = new List<BaseHwObj>( new ReadOnlyList<BaseHwObj>(oHwObjList) );
				candidatesList = candidatesList.FindAll( delegate( BaseHwObj ob ) { return ob.Localization == eObjectLocalization.Device && !ob.IsDeviceFixed; } );
				candidatesList.Sort( new BaseHwObj.HwObjectDeployComparer() );

				int num = candidatesList.Count;

				for ( int i = num - (numberOfExternalObj - moved) ; i < num ; i++ )
				{
					BaseHwObj obj = candidatesList[i];

					ChannelInfo info = pGetChannelInfo( obj );

					//Check DI that is normal
					if ( obj.IOMDestinationChannel == eObjectType.DI && iom.GetFreeChannels( eObjectType.DI ) == 0 && !((DI)obj).HasFixedChannel )
					{
						obj.IOMDestinationChannel = eObjectType.UI_DI;
					}

					// There is no more room in this device, so we advance to the next
					if ( iom.GetFreeChannels( obj.IOMDestinationChannel ) == 0 )
					{
						// On the new IOM the UI_DI fallback is undone, so the object targets a
						// plain DI channel there first.
						currIndex++;

						iom = usableIOMs[currIndex];

						if ( obj.IOMDestinationChannel == eObjectType.UI_DI )
						{
							obj.IOMDestinationChannel = eObjectType.DI;
						}
						
					}

					// Take one channel from UI_X
					iom.UseChannel( obj.IOMDestinationChannel );
					obj.ExternalIndex = currIndex;
					obj.SetLocalization( eObjectLocalization.IOM , iom.SupportedIOMChannels );
					// Unlike objects placed through external setup, these are left not IOM-fixed.
					obj.IsIOMFixed = false;
				}
			}

			pRemapChannels( oHwObjList );
		}

		/// <summary>
		/// Puts every hardware object back on the platform's generic device. An ExternalIndex of -1
		/// becomes counter slot 0 in pGetValidChannelNumber.
		/// </summary>
		public void ResetGenericObjectLocalization()
		{
			foreach ( BaseHwObj obj in m_Context.HwObjectContainer.AllHwObjects )
			{
				obj.ExternalIndex = -1;
				obj.SetLocalization( eObjectLocalization.Device , m_Context.PlatformGenericDevice.FxDevice.SupportedChannels );
			}
		}

		/// <summary>
		/// Needs a selected couple, since SelectedDeviceIOM is dereferenced without a null check.
		/// Each IOM takes the objects localized to IOM whose ExternalIndex equals that module's
		/// position, in AI, AO, DI, DO order.
		/// </summary>
		public void CreateInnerIOMStructure()
		{
			int index = 0;

			HwObjectsContainer all = m_Context.HwObjectContainer;

			if ( m_Context.SelectedDeviceIOM.IOMs != null )
			{
				foreach ( IOMApplicationModel currIOM in m_Context.SelectedDeviceIOM.IOMs )
				{
					currIOM.IOMObjects.Clear();

					// Page the assignments in this module
					pAddObjects( currIOM , index , all.AIs );
					pAddObjects( currIOM , index , all.AOs );
					pAddObjects( currIOM , index , all.DIs );
					pAddObjects( currIOM , index , all.DOs );

					index++;

					pPreviewIOMObjects( currIOM );
				}
			}
		}


		/// <summary>
		/// Groups objects by position into sets of eight. For example, 17 objects get indexes 0
		/// (first eight), 1 (next eight) and 2 (last one), so NumberOfIOMObjects is 3; with no
		/// objects it is still 1.
		/// </summary>
		private void pPreviewIOMObjects( IOMApplicationModel oIOMModel )
		{
			int iomChannelIndex = 0;
			int iomObjectIndex = 0;

			foreach ( BaseHwObj obj in oIOMModel.IOMObjects )
			{
				iomObjectIndex = iomChannelIndex / 8;
				obj.IomObjectIndex = iomObjectIndex;
				iomChannelIndex++;
			}

			oIOMModel.NumberOfIOMObjects = iomObjectIndex + 1;
		}

		private void pAddObjects( IOMApplicationModel oIOMModel , int index , System.Collections.IEnumerable oObjList )
		{
			foreach ( BaseHwObj obj in oObjList )
			{
				if ( obj.Localization == eObjectLocalization.IOM && obj.ExternalIndex == index )
				{
					oIOMModel.IOMObjects.Add( obj );
				}
			}
		}

		/// <summary>
		/// Device objects are filtered by ObjectType against the selected device's channels, or
		/// against the first device application's device when none is selected. IOM objects are
		/// filtered by IOMDestinationChannel against the channels of the IOM at their
		/// ExternalIndex. There, AI, UI_AI and UI_DI all look for AnalogInvalid input channels.
		/// </summary>
		public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> GetScanningChannels( BaseHwObj oHwObj )
		{
			JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> ret = null;
			IDevice device;
			IOMApplicationModel iom;

			eChannelType chType = eChannelType.None;
			eChannelDirection chDir = eChannelDirection.Unknown;


			if ( oHwObj.Localization == eObjectLocalization.Device )
			{
				eObjectType type = oHwObj.ObjectType;

				switch ( type )
				{
					case eObjectType.AI:
						chType = eChannelType.Analog;
						chDir = eChannelDirection.Input;
						break;
					case eObjectType.DI:
						chType = eChannelType.Digital;
						chDir = eChannelDirection.Input;
						break;
					case eObjectType.AO:
						chType = eChannelType.Analog;
						chDir = eChannelDirection.Output;
						break;
					case eObjectType.DO:
						chType = eChannelType.Digital;
						chDir = eChannelDirection.Output;
						break;
				}

				device = m_Context.ApplicationTemplate.DeviceApplications[ 0 ].Device;

				if ( m_Context.SelectedDeviceIOM != null )
				{
					device = m_Context.SelectedDeviceIOM.FxDevice;
				}

				ret = device.SupportedChannels.FindAll( delegate( IChannel ch ) { return ch.ChannelType == chType && ch.ChannelDirection == chDir; } );
			}
			else
			{
				// This branch needs a selected couple and an ExternalIndex that lies inside its
				// IOM list.
				iom = m_Context.SelectedDeviceIOM.IOMs[ oHwObj.ExternalIndex ];

				eObjectType type = oHwObj.IOMDestinationChannel;

				switch ( type )
				{
					case eObjectType.AI:
					case eObjectType.UI_AI:
					case eObjectType.UI_DI:
						chType = eChannelType.AnalogInvalid;
						chDir = eChannelDirection.Input;
						break;
					case eObjectType.DI:
					case eObjectType.DI_IC:
						chType = eChannelType.Digital;
						chDir = eChannelDirection.Input;
						break;
					case eObjectType.AO:
						chType = eChannelType.Analog;
						chDir = eChannelDirection.Output;
						break;
					case eObjectType.DO:
						chType = eChannelType.Digital;
						chDir = eChannelDirection.Output;
						break;
				}

				ret = iom.SupportedIOMChannels.FindAll( delegate( IChannel ch ) { return ch.ChannelType == chType && ch.ChannelDirection == chDir; } );
			}

			return ret;
		}


		/// <summary>
		/// Builds one counter slot when no couple is selected, otherwise NumberOfIOM + 1 slots.
		/// Counters carry over between objects, so earlier objects in each list get the lower free
		/// channels.
		/// </summary>
		public void RemapAllChannels()
		{
			int numDevice = 1;
			ResetChannelUsage();
			if ( m_Context.SelectedDeviceIOM != null )
			{
				numDevice = m_Context.SelectedDeviceIOM.NumberOfIOM + 1;
			}

			pResetChannelCounters( numDevice );
			pRemapChannels( m_Context.HwObjectContainer.AIs );
			pRemapChannels( m_Context.HwObjectContainer.AOs );
			pRemapChannels( m_Context.HwObjectContainer.DIs );
			pRemapChannels( m_Context.HwObjectContainer.DOs );
		}

		/// <summary>
		/// DIs whose wrapped SwID equals "O_INPCNTR_ID", ignoring case, target DI_IC channels; all
		/// others target plain DI.
		/// </summary>
		public void ResetDestinationDIChannels()
		{
			foreach ( DI diObj in m_Context.HwObjectContainer.DIs )
			{
				if ( diObj.WrappedObject.SwID.Equals( "O_INPCNTR_ID" , StringComparison.InvariantCultureIgnoreCase ) )
				{
					diObj.IOMDestinationChannel = eObjectType.DI_IC;
				}
				else
				{
					diObj.IOMDestinationChannel = eObjectType.DI;
				}
			}
		}

		/// <summary>
		/// Only the InUse flags are cleared; the channel each object holds is left unchanged.
		/// </summary>
		public void ResetChannelUsage()
		{
			DeviceIOMCouple device = m_Context.SelectedDeviceIOM;

			if ( device != null )
			{
				foreach ( IChannel ch in device.FxDevice.SupportedChannels )
				{
					ch.InUse = false;
				}

				if ( device.NumberOfIOM > 0 )
				{
					foreach ( IOMApplicationModel iom in device.IOMs )
					{
						foreach ( IChannel ch in iom.SupportedIOMChannels )
						{
							ch.InUse = false;
						}
					}
				}
			}
			else
			{
				// If we don't have a device selected is because we have selected a generic one
				foreach ( IChannel ch in m_Context.PlatformGenericDevice.FxDevice.SupportedChannels )
				{
					ch.InUse = false;
				}
			}
		}

		/// <summary>
		/// Walks the list in order, so each object's search starts where the previous object's
		/// search left the shared counter.
		/// </summary>
		public void pRemapChannels( System.Collections.IEnumerable oHwObjList )
		{
			int channel = 0;

			foreach ( BaseHwObj obj in oHwObjList )
			{
				// The children channels will be assigned inside of DO remapping
				if ( !( obj is DO ) || !((DO)obj).IsChild )
				{
					channel = pGetValidChannelNumber( obj , oHwObjList );

					obj.SetChannel( obj.MappedChannelIndex , channel );
				}
			}
		}


		/// <summary>
		/// Starts from the counter for this object's location and type and steps up until it finds
		/// a channel that is not in use. For a DO with children, it needs a run of valid channels
		/// for the parent and all children. It returns that channel number and stores the next one
		/// as the counter. For example, with 8 channels, counter 1 and channels 1–2 in use, it
		/// tries 1, then 2, then 3, returns 3 and stores 4.
		/// </summary>
		private int pGetValidChannelNumber( BaseHwObj oObj , System.Collections.IEnumerable oHwObjList )
		{
			int channel;
			int candidatesCount = 0;
			int model = 0;
			eObjectType localization;
			int destIOM;
			IChannel channelData = null;

			bool freeChannels;

			JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> scanningChannels = GetScanningChannels( oObj );

			candidatesCount = scanningChannels.Count;

			// external index is -1 for devices, so we increment by 1
			destIOM = oObj.ExternalIndex + 1;

			if ( oObj.Localization == eObjectLocalization.Device )
			{
				localization = oObj.ObjectType;
			}
			else
			{
				localization = oObj.IOMPhysicalDestinationChannel;

				// UI_AI and UI_DI share one UI counter, so both draw from the same sequence of
				// universal channels.
				if ( localization == eObjectType.UI_AI || localization == eObjectType.UI_DI )
				{
					localization = eObjectType.UI;
				}
			}

			freeChannels = false;
			bool fixedChannel = false;

			int num = 1;

			// The type must be one of the five keys seeded by pResetChannelCounters, or this
			// lookup throws.
			channel = m_numChannels[destIOM][localization];

			do
			{
				model = channel;

				// Get first channel which "model" points at - may be some digital output before in the queue (DOs in DI sockets)
				channelData = scanningChannels.Find( delegate( IChannel ch ) { return ch.ChannelNumber == model; } );

				DO doObj = oObj as DO;
				if ( doObj != null )
				{
					// freeChannels is true when model cannot be used, which keeps the loop
					// searching.
					freeChannels = !pIsValidChannel( oObj , oHwObjList , scanningChannels , model );

					// if I'm not fixed, enough channels for myself, my children and they don't overlap(and i'm not fixed) -> I win
					if ( !freeChannels && doObj.HasChildren )
					{
						for ( int i = 0 ; i < doObj.Children.Count ; i++ )
						{
							fixedChannel = !pIsValidChannel( oObj , oHwObjList , scanningChannels , model + i + 1 );

							if ( fixedChannel )
							{
								break;
							}
						}

						if ( !fixedChannel )
						{
							// When the parent and all children fit, the counter skips the whole
							// block; for example, a DO with 2 children at channel 5 moves the
							// counter to 8.
							num = doObj.Children.Count + 1;
						}
					}
				}


				channel += num;
			}
			while ( (  channelData != null && channelData.InUse || ( fixedChannel  || freeChannels ) ) && channel <= candidatesCount );

			// Past the last channel, both the result and the counter are clamped to the channel
			// count. For example, with 8 channels all in use it returns 8, and with no scanning
			// channels it returns 0.
			if ( model > candidatesCount )
			{
				model = candidatesCount;
			}

			m_numChannels[destIOM][localization] = channel > candidatesCount ? candidatesCount : channel;

			return model;
		}

		/// <summary>
		/// A channel is valid when no fixed-channel DO in the list already holds it, and it exists
		/// among the scanning channels without being in use.
		/// </summary>
		private bool pIsValidChannel( BaseHwObj oObj , System.Collections.IEnumerable oHwObjList , JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> scanningChannels , int num )
		{
			bool valid = IsUsableChannel( oHwObjList , num );

			// look for fixed channel that point on our location and not overlap with fixed
			if ( valid )
			{
				IChannel ch = scanningChannels.Find( delegate( IChannel c ) { return c.ChannelNumber == num; } );

				valid = ch != null && !ch.InUse;
			}

			return valid;
		}

		/// <summary>
		/// Every counter starts at 1, the lowest channel number that gets tried.
		/// </summary>
		private void pResetChannelCounters( int numDevices )
		{
			// key : number of device, 0 is the Device ; 1..10 are the IOMs
			m_numChannels = new Dictionary<int , Dictionary<eObjectType , int>>();

			for ( int i = 0 ; i < numDevices ; i++ )
			{
				m_numChannels.Add( i , new Dictionary<eObjectType , int>() );
				//the dictionary is used by index not by eObjectType value ,so if UI_AI yo can't ask UI_DI directly
				//pay attention: enum(eObjectType) is the same
				m_numChannels[i].Add( eObjectType.AI , 1 );
				m_numChannels[i].Add( eObjectType.AO , 1 );
				m_numChannels[i].Add( eObjectType.DO , 1 );
				m_numChannels[i].Add( eObjectType.DI , 1 );
				m_numChannels[i].Add( eObjectType.UI , 1 );
			}
		}

		/// <summary>
		/// Puts each object back on the channel recorded as its original value, matched by channel
		/// description in its current scanning list.
		/// </summary>
		internal void ResetOriginalChannels()
		{
			pResetOriginalChannels( m_Context.HwObjectContainer.AIs );
			pResetOriginalChannels( m_Context.HwObjectContainer.AOs );
			pResetOriginalChannels( m_Context.HwObjectContainer.DIs );
			pResetOriginalChannels( m_Context.HwObjectContainer.DOs );
		}

		private void pResetOriginalChannels( System.Collections.IEnumerable objList )
		{
			IHwObject hwObj;
			int currChannel;
			int originalChannel;
			JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> scanningChannels;
			string original;
			IChannel restoredChannel;

			foreach ( BaseHwObj obj in objList )
			{
				hwObj = obj.WrappedObject;

				currChannel = obj.MappedChannelIndex;

				// The key is the wrapped object's key, "@", and the mapped channel index. For
				// example, if the original value is 5, the search looks for a channel described as
				// "Channel_5".
				originalChannel = m_Context.GetChannelOriginalValue( hwObj.Key + "@" + currChannel );

				scanningChannels = GetScanningChannels( obj );

				original = "Channel_" + originalChannel;
				restoredChannel = null;

				// Find the index in the new device
				foreach ( IChannel channel in scanningChannels )
				{
					if ( channel.Description == original )
					{
						restoredChannel = channel;
						break;
					}
				}

				// With no matching description, the object keeps its current channel.
				if ( restoredChannel != null )
				{
					obj.SetChannel( currChannel , restoredChannel.ChannelNumber );
				}
			}
		}

		/// <summary>
		/// Stops at the first entry that is not a DO, so only a leading run of DOs is checked. num
		/// is unusable if one of those DOs has a fixed channel equal to it.
		/// </summary>
		private bool IsUsableChannel( System.Collections.IEnumerable oHwObjList , int num )
		{
			bool useable = true;

			foreach ( BaseHwObj obj in oHwObjList )
			{
				DO doObj = obj as DO;

				if ( doObj == null )
				{
					break;
				}

				if ( doObj.HasFixedChannel && num == doObj.GetChannel( doObj.MappedChannelIndex ) )
				{
					useable = false;
					break;
				}
			}

			return useable;
		}

		private struct ChannelInfo
		{
			public eChannelType ChannelType;
			public eChannelDirection ChannelDirection;
		}

		/// <summary>
		/// Uses the same type and direction mapping as GetScanningChannels does for device objects.
		/// The difference is that an analog input not on the device becomes AnalogInvalid, matching
		/// IOM channels.
		/// </summary>
		private ChannelInfo pGetChannelInfo( BaseHwObj oObj )
		{
			eChannelType chType = eChannelType.None;
			eChannelDirection chDir = eChannelDirection.Unknown;

			switch ( oObj.ObjectType )
			{
				case eObjectType.AI:
					chType = eChannelType.Analog;
					chDir = eChannelDirection.Input;
					break;
				case eObjectType.DI:
					chType = eChannelType.Digital;
					chDir = eChannelDirection.Input;
					break;
				case eObjectType.AO:
					chType = eChannelType.Analog;
					chDir = eChannelDirection.Output;
					break;
				case eObjectType.DO:
					chType = eChannelType.Digital;
					chDir = eChannelDirection.Output;
					break;
			}

			if ( ( oObj.Localization != eObjectLocalization.Device ) && chType == eChannelType.Analog && chDir == eChannelDirection.Input )
			{
				chType = eChannelType.AnalogInvalid;
			}

			return new ChannelInfo() { ChannelDirection = chDir, ChannelType = chType };
		}
	}
}
