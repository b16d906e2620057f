/*
 * Reads LON device capabilities from the LON configuration XML and turns them into per-device
 * limit objects. LONConfig loads the file once through a lazily created single instance and
 * indexes the shared system NV, system CP and standard profile definitions by their ID attribute.
 * It answers each query by finding the device's Device element, following its LONCardType
 * attribute to the matching LONCard element, and reading that card's lists and Limits attributes.
 * LONDeviceCaps copies those limits into fields when it is built and, on demand, builds fresh
 * system NV and CP items by resolving each card's item IDs against the shared definitions.
 */
using System;
using System.Xml;
using System.Collections.Generic;

using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Profiles.LON
{
	public class LONConfig : ILONConfig
	{
		const string LONCARDS = "//Capabilities/LONCards";
		const string ITEMS = "Items";
		const string K_ITEM_NODE = "Item";


		const string CROSS_TABLE	= "CrossTable";
		const string LIMITS_NV		= "Limits/NV";
		const string LIMITS_CP		= "Limits/CP";
		const string LIMITS_HEART_BEAT = "Limits/HeartBeat";

		const string K_STANDARD_PROFILES = "StdProfiles";
		const string K_STANDARD_PROFILE_ITEM = "StdProfile";

		#region ILONConfig methods

		// C#.equivalent of std::map is<std::string, XmlNode*> class 
		Dictionary<string, XmlNode> m_oDictSystemNVs = new Dictionary<string,XmlNode>();
		/// <summary>
		/// Like the NV map, these are keyed by ID attribute. The per-card lists under LONCard hold
		/// only ID references, which are resolved against these maps.
		/// </summary>
		Dictionary<string, XmlNode> m_oDictSystemCPs = new Dictionary<string, XmlNode>();
		Dictionary<string, XmlNode> m_oDictStandardProfiles = new Dictionary<string, XmlNode>();
		
		XmlDocument m_oXmlDoc;

		/// <summary>
		/// Created on the first GetInstance call and reused afterwards, so the file is read only
		/// once per process.
		/// </summary>
		static LONConfig m_oInstance;

		private LONConfig() 
		{
			this.m_oXmlDoc = new XmlDocument();
			// With no resolver, loading does not fetch external DTDs or entities referenced by the
			// file.
			this.m_oXmlDoc.XmlResolver = null;

			// The path comes from DBConnections. A missing or malformed file makes Load throw, and
			// GetInstance then propagates that exception without storing an instance, so the next
			// call tries again.
			this.m_oXmlDoc.Load( DBConnections.GetInstance().LONConfiguratuonFile );

			foreach( XmlNode oXml in this.m_oXmlDoc.SelectNodes( "Capabilities/SystemItems/SystemNVS/Item" ) )
			{
				// Add throws on a repeated ID, so IDs must be unique within each section, and
				// every Item needs an ID attribute.
				this.m_oDictSystemNVs.Add(oXml.Attributes["ID"].Value , oXml);
			}

			foreach( XmlNode oXml in this.m_oXmlDoc.SelectNodes( "Capabilities/SystemItems/SystemCPS/Item" ) )
			{
				this.m_oDictSystemCPs.Add(oXml.Attributes["ID"].Value , oXml);
			}

			foreach( XmlNode oXml in this.m_oXmlDoc.SelectNodes( "Capabilities/" + K_STANDARD_PROFILES + "/" + K_STANDARD_PROFILE_ITEM ) )
			{
				this.m_oDictStandardProfiles.Add( oXml.Attributes["ID"].Value , oXml);
			}
			
		}

		

		public static LONConfig GetInstance()
		{
			if( m_oInstance == null )
				m_oInstance = new LONConfig();

			return m_oInstance;
		}

		/// <summary>
		/// Returns null when no Device element has this Name. A matched Device must carry a
		/// LONCardType attribute.
		/// </summary>
		string pGetLONCardType( string strDeviceName )
		{			
			XmlNode oDeviceNode = this.m_oXmlDoc.SelectSingleNode("Capabilities/Devices/Device[@Name='" + strDeviceName + "']");
			if( oDeviceNode == null ) return null;

			return oDeviceNode.Attributes["LONCardType"].Value;
		}

		/// <summary>
		/// For an unknown device the type is null and concatenates as empty text, so the query
		/// looks for an empty Type. Every getter that dereferences this node therefore needs a
		/// device whose card is defined.
		/// </summary>
		XmlNode pGetLONCardXmlNode( string strDeviceName )
		{
			string strLONCardType = this.pGetLONCardType( strDeviceName );
			return this.m_oXmlDoc.SelectSingleNode("Capabilities/LONCards/LONCard[@Type=\"" + strLONCardType + "\"]");
		}

		public bool IsDeviceSupported(string strDeviceName)
		{
			XmlNode oDeviceNode = this.m_oXmlDoc.SelectSingleNode("Capabilities/Devices/Device[@Name='" + strDeviceName + "']");
			return ( oDeviceNode != null  );

		}

		/// <summary>
		/// Unlike the private lookup, an unknown device here raises LONProfileException with
		/// DeviceUnknown instead of yielding null.
		/// </summary>
		public string GetProgramIDSuffix(string strDeviceName)
		{
			XmlNode oDeviceNode = this.m_oXmlDoc.SelectSingleNode("Capabilities/Devices/Device[@Name='" + strDeviceName + "']");
			if( oDeviceNode == null )
				throw new LONProfileException( LONProfileException.eLONProfileExceptionType.DeviceUnknown );
													   
			return oDeviceNode.Attributes["ProgramIDSuffix"].Value;
		}
	
		/// <summary>
		/// Maps the card type text to the enum by exact, case-sensitive match. An unknown device
		/// gives a null type, which, like any unlisted text, falls to the default branch and throws
		/// LONCardTypeNotSupported, so INVALID is never returned.
		/// </summary>
		public eLONCardType GetLONCardType(string strDeviceName)
		{		
			eLONCardType eType = eLONCardType.INVALID;
			
			string 	strType 	= this.pGetLONCardType( strDeviceName );
			switch ( strType )
			{
				case "MasterDisplay":
					eType = eLONCardType.MasterDisplay; 
					break;

				case "FX05":
						eType = eLONCardType.FX05; 
						break;

				case "FX06":
						eType = eLONCardType.FX06; 
						break;

				case "FX10":
						eType = eLONCardType.FX10; 
						break;

				case "FX15_16":
						eType = eLONCardType.FX15_16; 
						break;

				case "FXGeneric":
						eType = eLONCardType.FXGeneric; 
						break;					
				
				default:
						throw new LONProfileException( LONProfileException.eLONProfileExceptionType.LONCardTypeNotSupported );
			}
						
			return eType;
		}

		/// <summary>
		/// The card's Item children only name IDs; each is resolved against the shared map, so an
		/// ID missing there throws KeyNotFoundException. CloneNode(false) copies the element with
		/// its attributes but not its children, which is all pBuildLONItem reads. Callers never
		/// receive the shared nodes themselves.
		/// </summary>
		public IEnumerable<XmlNode>  GetSystemNVs( string strDeviceName )
		{
			List<XmlNode> oList = new List<XmlNode>();
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNodeList oNodeList = oLONCardNode.SelectNodes("SystemItems/SystemNVS/Item");

			foreach( XmlNode oNode in oNodeList )
			{
				string strId =  oNode.Attributes["ID"].Value ;
				oList.Add( m_oDictSystemNVs[ strId ].CloneNode(false) );			//no need to deep clone
			}
			return oList;
		}

		/// <summary>
		/// Same resolution as GetSystemNVs, against the system CP map.
		/// </summary>
		public IEnumerable<XmlNode> GetSystemCPs(string strDeviceName)
		{
			List<XmlNode> oList = new List<XmlNode>();
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNodeList oNodeList = oLONCardNode.SelectNodes("SystemItems/SystemCPS/Item");

			foreach( XmlNode oNode in oNodeList )
			{
				string strId =  oNode.Attributes["ID"].Value ;
				oList.Add( m_oDictSystemCPs[ strId ].CloneNode(false) );
			}
			return oList;
		}

		/// <summary>
		/// Builds a new LONStandardProfile for each StdProfile reference on the card, in card
		/// order. ShortDex and XmlFile come from the shared definition with that ID.
		/// </summary>
		public IList<ILONStandardProfile> GetStandardProfiles( string strDeviceName )
		{
			List<ILONStandardProfile> oList = new List<ILONStandardProfile>();
			XmlNode oLONCardNode	= this.pGetLONCardXmlNode (strDeviceName);
			XmlNodeList nodeList	= oLONCardNode.SelectNodes("StdProfiles/StdProfile");

			foreach(XmlNode oParentNode in nodeList )
			{
				string nodeID		= oParentNode.Attributes["ID"].Value;
				XmlNode myNode		= this.m_oDictStandardProfiles[nodeID];
				string shortDex		= myNode.Attributes["ShortDex"].Value;
				string XMLDEV		= myNode.Attributes["XmlFile"].Value;
				ILONStandardProfile oStdProf = new LONStandardProfile(nodeID, shortDex, XMLDEV);
				oList.Add(oStdProf);
			}
			return oList;
		}

		/// <summary>
		/// Each limit getter repeats the device and card lookups and parses one attribute of the
		/// card's Limits/NV or Limits/CP element. A missing attribute or non-numeric text makes it
		/// throw.
		/// </summary>
		public int GetMaxNumNVS(string strDeviceName)
		{
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oLimits = oLONCardNode.SelectSingleNode( LIMITS_NV );
			return Convert.ToInt32( oLimits.Attributes["MaxNum"].Value );
		}
	
		public int GetMaxStorageNVS(string strDeviceName)
		{
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oLimits = oLONCardNode.SelectSingleNode( LIMITS_NV );
			return Convert.ToInt32(oLimits.Attributes["MaxStorage"].Value );
		}
	
		public int GetMaxFileSizeNVS(string strDeviceName)
		{
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oLimits = oLONCardNode.SelectSingleNode( LIMITS_NV );
			return Convert.ToInt32( oLimits.Attributes["MaxFileSize"].Value );
		}

		public int GetMaxCovNVOs(string strDeviceName)
		{
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oLimits = oLONCardNode.SelectSingleNode(LIMITS_NV );
			return Convert.ToInt32( oLimits.Attributes["MaxCOVNVOs"].Value );
		}
	
		public int GetMaxRxHbtNVIs(string strDeviceName)
		{
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oLimits = oLONCardNode.SelectSingleNode(LIMITS_NV );
			return Convert.ToInt32( oLimits.Attributes["MaxRxHbtNVIs"].Value );
		}

		public int GetMaxNumCPS(string strDeviceName)
		{
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oLimits = oLONCardNode.SelectSingleNode( LIMITS_CP );
			return Convert.ToInt32( oLimits.Attributes["MaxNum"].Value );
		}

		public int GetMaxStorageCPS(string strDeviceName)
		{
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oLimits = oLONCardNode.SelectSingleNode( LIMITS_CP );
			return Convert.ToInt32( oLimits.Attributes["MaxStorage"].Value );
		}
	
		public int GetMaxFileSizeCPS(string strDeviceName)
		{
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oLimits = oLONCardNode.SelectSingleNode( LIMITS_CP );
			return Convert.ToInt32( oLimits.Attributes["MaxFileSize"].Value );
		}

		public int GetMaxMaxCovCPS(string strDeviceName)
		{
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oLimits = oLONCardNode.SelectSingleNode( LIMITS_CP );
			return Convert.ToInt32( oLimits.Attributes["MaxCOVCPs"].Value );
		}
	
		/// <summary>
		/// Defaults to Standard. Only a CrossTable element whose Extended attribute is exactly "1"
		/// selects Extended, and a card with no CrossTable stays Standard.
		/// </summary>
		public eCrossTable GetLONCrossTableType(string strDeviceName)
		{	
			eCrossTable eResult = eCrossTable.Standard;
			XmlNode oLONCardNode= this.pGetLONCardXmlNode (strDeviceName);
			XmlNode oCT = oLONCardNode.SelectSingleNode( CROSS_TABLE );
			if ( oCT != null && oCT.Attributes["Extended"].Value == "1" )
				eResult = eCrossTable.Extended;
			return eResult;
		}

		//// ILONDeviceCaps glue methods
		public bool IsDeviceSupported(IDevice oDevice)
		{
			// The IDevice overloads forward the device's Name to the string versions.
			return (IsDeviceSupported(oDevice.Name) );
		}

		public int GetMaxNumNVS(IDevice oDevice)
		{
			return(GetMaxNumNVS( oDevice.Name ));
		}

		public int GetMaxNumCPS(IDevice oDevice)
		{
			return (GetMaxNumCPS( oDevice.Name));
		}


#endregion
	}



	/// <summary>
	/// Limits, card type, cross-table type and standard profiles are read once when the object is
	/// built. ProgramIDSuffix and the system item lists go back to LONConfig on each access.
	/// </summary>
	[Serializable]
	public class LONDeviceCaps : ILONDeviceCaps, ICloneable
	{
		string m_strDeviceName;
		ILONProfile m_oLONProfile;

		IList<ILONStandardProfile> m_oListStandardProfiles;

		int m_nMaxNVCount;
		int m_nMaxCPCount;
		int m_nMaxNVStorage;
		int m_nMaxCPStorage;
		int m_nMaxRxHbtNVs;
		int m_nMaxCOVCPs;
		int m_nMaxCOVNVOs;

		long m_nMaxCPFile2Size;
		long m_nMaxSISDFileSize;

		eCrossTable m_eCrossTableType;
		eLONCardType m_eLONCardType = eLONCardType.INVALID;
		/// <summary>
		/// Set only by CreateInstance. An object built with the public constructor keeps the enum's
		/// default value, which SystemNVs and SystemCPs then hand to the item factory.
		/// </summary>
		JALBERIO.Common.UoM.eMeasureSystem m_eMeasureSystem;

		public LONDeviceCaps( ILONProfile oLONProfile, string strDeviceName )
		{
			this.m_strDeviceName = strDeviceName;
			this.m_oLONProfile = oLONProfile;

			// An unknown device or card type throws here, before any limit is read, so a
			// constructed object never holds INVALID as its card type.
			this.m_eLONCardType = LONConfig.GetInstance().GetLONCardType( strDeviceName );
			this.m_eCrossTableType = LONConfig.GetInstance().GetLONCrossTableType( strDeviceName );

			this.m_nMaxNVCount			= LONConfig.GetInstance().GetMaxNumNVS( strDeviceName );
			this.m_nMaxNVStorage		= LONConfig.GetInstance().GetMaxStorageNVS( strDeviceName );
			// File-size limits are stored as long, though LONConfig parses them as int.
			this.m_nMaxSISDFileSize		= LONConfig.GetInstance().GetMaxFileSizeNVS( strDeviceName );
			this.m_nMaxRxHbtNVs			= LONConfig.GetInstance().GetMaxRxHbtNVIs( strDeviceName );
			this.m_nMaxCOVNVOs			= LONConfig.GetInstance().GetMaxCovNVOs( strDeviceName );
		
			this.m_nMaxCPCount			= LONConfig.GetInstance().GetMaxNumCPS( strDeviceName );
			this.m_nMaxCPStorage		= LONConfig.GetInstance().GetMaxStorageCPS( strDeviceName );
			this.m_nMaxCPFile2Size		= LONConfig.GetInstance().GetMaxFileSizeCPS( strDeviceName );
			this.m_nMaxCOVCPs			= LONConfig.GetInstance().GetMaxMaxCovCPS( strDeviceName );

			this.m_oListStandardProfiles = LONConfig.GetInstance().GetStandardProfiles(strDeviceName);
		}

		public static LONDeviceCaps CreateInstance(ILONProfile oLONProfile, string strDeviceName, JALBERIO.FX.Types.TypeBuilderEx typeBuilder, JALBERIO.Common.UoM.MeasureSystem measureSystem)
		{
			LONDeviceCaps oDeviceCaps = new LONDeviceCaps(oLONProfile, strDeviceName);
			// Stored for the SystemNVs and SystemCPs properties; the value is cast straight to
			// eMeasureSystem.
			oDeviceCaps.m_eMeasureSystem = (JALBERIO.Common.UoM.eMeasureSystem)measureSystem;
			return oDeviceCaps;
		}

		/// <summary>
		/// Turns one system item definition into a network item. ID, Name, Direction and SNVT must
		/// be present. SelfDoc, AlwaysCreate, FuncBlockKey, Scope, ResourceIndex and RawValue
		/// default to empty text, and an empty FuncBlockKey gives no functional block.
		/// </summary>
		ILONNetworkItem pBuildLONItem( XmlNode oXmlNode , bool bPermanent, LONNetworkItemFactory oNetworkItemFactory, FunctBlockFinder oFunctBlockFinder)
		{
			string strID   =  oXmlNode.Attributes["ID"].Value;
			string strName =  oXmlNode.Attributes["Name"].Value;
			string strDirA  = oXmlNode.Attributes["Direction"].Value;
			string strSnvt =  oXmlNode.Attributes["SNVT"].Value;
			string strSelfDoc = "";
			string strAlwaysCreate = "";
			if( oXmlNode.Attributes["AlwaysCreate"] != null )
				strAlwaysCreate = oXmlNode.Attributes["AlwaysCreate"].Value;
			if( oXmlNode.Attributes["SelfDoc"] != null )
				strSelfDoc =  oXmlNode.Attributes["SelfDoc"].Value;			
			string strFuncBlockKey = "";
			if( oXmlNode.Attributes["FuncBlockKey"] != null )
				strFuncBlockKey = oXmlNode.Attributes["FuncBlockKey"].Value;			
			string strScope = "";
			if(oXmlNode.Attributes["Scope"] != null) 
				strScope = oXmlNode.Attributes["Scope"].Value;			
			string strResourceIndex = "";
			if(oXmlNode.Attributes["ResourceIndex"] != null) 
				strResourceIndex = oXmlNode.Attributes["ResourceIndex"].Value;
			string strRawValue = "";
			if( oXmlNode.Attributes["RawValue"] != null )
				strRawValue = oXmlNode.Attributes["RawValue"].Value;



			IType oType = TypeBuilder.GetInstance().Build( strSnvt );
			
			eDirection eDir = eDirection.Input;
			// Any Direction other than exactly "Input" is treated as Output, including "input" in
			// lower case.
			if( strDirA != "Input" )
				eDir = eDirection.Output;
			
			ILONNetworkItem oLONItem;

			oLONItem = oNetworkItemFactory.BuildLONNetworkItem(strName, strSelfDoc, oType, strRawValue, 
				eDir, bPermanent, true, true, -1, oFunctBlockFinder.GetFromKey(strFuncBlockKey) );

			// Only the CP path passes bPermanent as true. A tuning CP then needs a Scope naming an
			// eLONScopeCP member and an integer ResourceIndex; with the empty defaults, Enum.Parse
			// or int.Parse throws. AlwaysCreate is true only for "1".
			if( bPermanent  && ( oLONItem is LONNetworkTuningCP ) )
			{
				LONNetworkTuningCP oLONTCP = (LONNetworkTuningCP)oLONItem;
				oLONTCP.Scope = (eLONScopeCP)Enum.Parse( typeof(eLONScopeCP), strScope );
				oLONTCP.ResourceIndex = int.Parse( strResourceIndex );
				oLONTCP.AlwaysCreate = ( strAlwaysCreate=="1" );
			}
			return oLONItem;
		}


		#region Properties

		public int MaxNVCount
		{
			get {return this.m_nMaxNVCount;}
		}

		public int MaxCPCount
		{
			get {return this.m_nMaxCPCount;}
		}

		public int MaxNVStorage
		{
			get {return this.m_nMaxNVStorage;}
		}

		public int MaxCPStorage
		{
			get {return this.m_nMaxCPStorage;}
		}

		public int MaxRxHbtNVs
		{
			get {return this.m_nMaxRxHbtNVs;}
		}

		public int MaxCOVCPs
		{
			get {return this.m_nMaxCOVCPs;}
		}

		public int MaxCovNVOs
		{
			get {return this.m_nMaxCOVNVOs;}
		}

		public long MaxCPFile2Size
		{
			get {return this.m_nMaxCPFile2Size;}
		}

		public long MaxSISDFileSize
		{
			get {return this.m_nMaxSISDFileSize;}
		}

		public eCrossTable CrossTableType
		{
			get {return this.m_eCrossTableType;}
		}

		public eLONCardType LONCardType
		{
			get {return this.m_eLONCardType;}
		}

		public string ProgramIDSuffix
		{
			// Looked up on every read rather than stored, so an unknown device throws
			// DeviceUnknown at this point.
			get {return LONConfig.GetInstance().GetProgramIDSuffix(this.m_strDeviceName);}
		}

		/// <summary>
		/// The system items in the measure system given to CreateInstance.
		/// </summary>
		public IList<ILONNetworkNV> SystemNVs
		{
			get {return this.GetSystemNVs(this.m_eMeasureSystem);}
		}

		public IList<ILONTuningCP> SystemCPs
		{
			get {return this.GetSystemCPs(this.m_eMeasureSystem);}
		}

		#endregion


#region ILONDeviceCaps 

		/// <summary>
		/// Each call builds a new list of new items, using a new factory for the given measure
		/// system and a new block index over the current profile. Blocks added to the profile since
		/// the last call are therefore found. The cast requires the factory to return an
		/// ILONNetworkNV for these definitions.
		/// </summary>
		public IList<ILONNetworkNV> GetSystemNVs(JALBERIO.Common.UoM.eMeasureSystem MeasureSystem)
		{
			IList<ILONNetworkNV> oList = new List<ILONNetworkNV>();
			LONNetworkItemFactory oNetworkItemFactory = new LONNetworkItemFactory(MeasureSystem);
			
			FunctBlockFinder oFunctBlockFinder = new FunctBlockFinder( this.m_oLONProfile);

			foreach( XmlNode oXmlNode in LONConfig.GetInstance().GetSystemNVs( this.m_strDeviceName )  )
			{
								
				oList.Add( (ILONNetworkNV)pBuildLONItem( oXmlNode, false , oNetworkItemFactory, oFunctBlockFinder ) );
			}
			return oList;

		}

		/// <summary>
		/// Same as GetSystemNVs, but items are built as permanent, so tuning CPs take Scope,
		/// ResourceIndex and AlwaysCreate from the definition.
		/// </summary>
		public IList<ILONTuningCP> GetSystemCPs(JALBERIO.Common.UoM.eMeasureSystem MeasureSystem)
		{
			IList<ILONTuningCP> oList = new List<ILONTuningCP>();
			LONNetworkItemFactory oNetworkItemFactory = new LONNetworkItemFactory(MeasureSystem);
			
			FunctBlockFinder oFunctBlockFinder = new FunctBlockFinder( this.m_oLONProfile);

			foreach( XmlNode oXmlNode in LONConfig.GetInstance().GetSystemCPs( this.m_strDeviceName )  )
			{
				oList.Add ( (ILONTuningCP)pBuildLONItem( oXmlNode, true , oNetworkItemFactory , oFunctBlockFinder) ); 
			}
			return oList;

		}

		
		//----------- LON PROFILE CONFIG METHODS ----------
		IList<ILONStandardProfile> ILONDeviceCaps.StandardProfiles
		{
			// Returns the list built in the constructor itself rather than a copy, so a caller's
			// changes are seen by later readers.
			get	{ return this.m_oListStandardProfiles; }
		}

		public string DeviceName
		{
			get	{ return m_strDeviceName; }
		}

#endregion
		#region ICloneable Members

		public object Clone()
		{
			return JALBERIO.Utilities.Cloning.CloningUtility.Clone<LONDeviceCaps>( this );
		}

		#endregion
	}
}
