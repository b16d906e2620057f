/*
 * Converts LON network items between XML profile elements and in-memory NV, CP and tuning CP
 * objects. The element-based BuildLONNetworkItem reads attributes through pReadAttribute and
 * validates them. It then hands off to the typed overload, which picks the object kind and parses
 * any self-documentation. For tuning CPs, pBuildTuningList attaches the NVs listed under
 * LinkedNVs. SaveNetworkItem writes the reverse mapping, and for FastMap profiles it regenerates
 * self-documentation through the BuildSelfDocumentation overloads. The measure system passed to
 * the constructor is stamped onto numeric CP values decoded from RawValue.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using JALBERIO.FX.Types;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.Profiles.LON
{
	public class LONNetworkFactory
	{
		/// <summary>
		/// Attribute names shared by reading and saving, so an element written by SaveNetworkItem
		/// can be read back with the same keys.
		/// </summary>
		protected const string ATTRIBUTE_NAME = "Name";
		protected const string ATTRIBUTE_POINTKEY = "PointKey";
		protected const string ATTRIBUTE_SELFDOC = "SelfDoc";
		protected const string ATTRIBUTE_STORAGECLASS = "StorageClass";
		protected const string ATTRIBUTE_DIRECTION = "Direction";
		protected const string ATTRIBUTE_SNVT = "SNVT";
		protected const string ATTRIBUTE_RAWVALUE = "RawValue";
		protected const string ATTRIBUTE_FUNCTIONALBLOCKKEY = "FuncBlockKey";
		protected const string ATTRIBUTE_LON_INDEX = "Index";
		protected const string ATTRIBUTE_IS_SYSTEM = "IsSystem";
		protected const string ATTRIBUTE_RECEIVE_HEART_BEAT = "ReceiveHeartBeat";

		/// <summary>
		/// Wrapper and child element names for a tuning CP's linked NVs, read as the XPath
		/// "LinkedNVs/LinkedNV".
		/// </summary>
		protected const string XML_LINKEDITEMS = "LinkedNVs";
		protected const string XML_LINKEDITEM = "LinkedNV";

		/// <summary>
		/// Commas separate self-documentation fields; dots separate several NV indexes inside the
		/// one selector field.
		/// </summary>
		protected const char CP_SELFDOC_SEPARATOR = ',';
		protected const char CP_SELECTOR_SEPARATOR = '.';
		/// <summary>
		/// A verbatim string, so this appends the four characters backslash, x, 8, 0 after the
		/// scope digit rather than a single byte.
		/// </summary>
		protected const string CP_SELFDOC_FLAG = @"\x80";
		/// <summary>
		/// Cast to eMeasureSystem and applied only to INumericValue results decoded from a CP's raw
		/// hex.
		/// </summary>
		private MeasureSystem _measureSystem = MeasureSystem.Unit;

		public LONNetworkFactory( MeasureSystem measureSystem )
		{
			_measureSystem = measureSystem;
		}

		/// <summary>
		/// Throws LONProfileException for a null element, an empty Name, a StorageClass other than
		/// NV or CP (case-insensitive), an NV Direction other than Input or Output, or an empty
		/// SNVT. Because pReadAttribute returns "" for a missing attribute, an absent attribute
		/// fails these checks the same way as an empty one.
		/// </summary>
		public JALBERIO.Common.Network.LON.ILONNetworkItem BuildLONNetworkItem( LONProfile profile, XmlElement element, TypeBuilderEx typeBuilder ) 
		{	
			if(element == null)
				throw new LONProfileException( LONProfileException.eLONProfileExceptionType.ArgumentNull );

			string name = this.pReadAttribute( element, ATTRIBUTE_NAME );
			string pointKey = this.pReadAttribute( element, ATTRIBUTE_POINTKEY );
			string selfDoc = this.pReadAttribute( element, ATTRIBUTE_SELFDOC );
			string storage = this.pReadAttribute( element, ATTRIBUTE_STORAGECLASS );
			string direction = this.pReadAttribute( element, ATTRIBUTE_DIRECTION );
			string snvt = this.pReadAttribute( element, ATTRIBUTE_SNVT );
			string dataValue = this.pReadAttribute( element, ATTRIBUTE_RAWVALUE );
			string functionalBlockKey = this.pReadAttribute( element, ATTRIBUTE_FUNCTIONALBLOCKKEY );
			string lonIndexStr = this.pReadAttribute( element, ATTRIBUTE_LON_INDEX );
			string isSystem = this.pReadAttribute( element, ATTRIBUTE_IS_SYSTEM );
            // Only the exact string "1" turns this on, and it is applied later only to input NVs
            // in profiles other than FastMap.
            bool hasHeartBeat = this.pReadAttribute( element, ATTRIBUTE_RECEIVE_HEART_BEAT ) == "1"; 

			if(name == "")
				throw new LONProfileException( LONProfileException.eLONProfileExceptionType.NameAttributeEmpty );
			
			if(storage.ToUpper() != "NV" && storage.ToUpper() != "CP")
				throw new LONProfileException( LONProfileException.eLONProfileExceptionType.StorageClassNotSupported );
			
			// CPs skip the direction check; the typed overload forces them to Input anyway.
			if(direction.ToUpper() != "INPUT" && direction.ToUpper() != "OUTPUT" && storage.ToUpper() == "NV")
				throw new LONProfileException( LONProfileException.eLONProfileExceptionType.DirectionNotSupported );
			
			if(snvt == "") 
				throw new LONProfileException( LONProfileException.eLONProfileExceptionType.SNVTTypeAttributeEmpty );

			// A missing Index defaults to the current count of the matching list. For example,
			// with 3 NVs already loaded, a new NV gets index 3. A non-numeric Index makes the
			// later Convert.ToInt32 throw FormatException.
			if(String.IsNullOrEmpty(lonIndexStr))
			{
				if(storage.ToUpper() == "NV")
					lonIndexStr = Convert.ToString(profile.NVItems.Count);
				else
					lonIndexStr = Convert.ToString(profile.CPItems.Count);
			}

			JALBERIO.Common.Network.LON.ILONFunctionalBlock functionalBlock = null;

			// The key must parse as Int64; otherwise Convert throws.
			if(functionalBlockKey != "") 
				functionalBlock = profile.GetFunctionalBlockFromKey(Convert.ToInt64(functionalBlockKey));

			JALBERIO.Common.Network.LON.ILONNetworkItem item;
			// In FastMap, an empty or missing PointKey counts as unbound, which makes the item
			// OnTheNetwork. Other profile types pass false, so there only system items go on the
			// network.
			if(profile.Type == JALBERIO.Common.Network.LON.eLONProfileType.FastMap) 
			{	
				item = BuildLONNetworkItem(name, selfDoc, 
											typeBuilder.Build(snvt), 
											dataValue, 
											direction.ToUpper() == "OUTPUT" ? eDirection.Output : eDirection.Input, 
											storage.ToUpper() == "NV" ? false : true, 
											isSystem == "1" ? true : false, 
											String.IsNullOrEmpty( pointKey ), 
											Convert.ToInt32(lonIndexStr), functionalBlock);												
			}
			else 
			{
				item = BuildLONNetworkItem(name, selfDoc, 
											typeBuilder.Build(snvt), 
											dataValue, 
											direction.ToUpper() == "OUTPUT" ? eDirection.Output : eDirection.Input, 
											storage.ToUpper() == "NV" ? false : true, 
											isSystem == "1" ? true : false,
											false, 
											Convert.ToInt32(lonIndexStr), functionalBlock);

				// Heartbeat is set only for input NVs; CPs and output NVs ignore ReceiveHeartBeat.
				if( item is LONNetworkNV ) 
				{
					LONNetworkNV nv = (LONNetworkNV)item;
					if( nv.Direction == eDirection.Input )
						nv.HasHeartBeat = hasHeartBeat;
				}
			}
			
			// Linked NVs are resolved from the LinkedNVs children after the item exists.
			if(item is LONNetworkTuningCP)
				pBuildTuningList(profile, (LONNetworkTuningCP)item, element);

			return item;
		}


		/// <summary>
		/// isPermanent false yields an NV with the given direction. isPermanent true yields a CP,
		/// which is a tuning CP when isSystem is set and otherwise a plain CP with FunctionalBlock
		/// applicability and LocalUnviolatable scope. Only CPs decode rawValue.
		/// </summary>
		public JALBERIO.Common.Network.LON.ILONNetworkItem BuildLONNetworkItem(string name, string selfDoc, IType type, string rawValue, eDirection direction, bool isPermanent, bool isSystem, bool isUnbound, int lonIndex, JALBERIO.Common.Network.LON.ILONFunctionalBlock block)
		{
			LONNetworkItem item;
			if(!isPermanent)
			{
				item = new LONNetworkNV();
				item.Direction = direction;
			}
			else
			{
				if ( !isSystem )
					item = new LONNetworkCP(JALBERIO.Common.Network.LON.eLONApplicability.FunctionalBlock, JALBERIO.Common.Network.LON.eLONScopeCP.LocalUnviolatable);
				else
					item = new LONNetworkTuningCP();

				if(!String.IsNullOrEmpty(rawValue))
				{
					byte[] rawByte = JALBERIO.FX.ExportManager.HexToByte(rawValue);
					item.Value = JALBERIO.Common.Items.Converter.RawToValue( type, rawByte, true );
					if(item.Value is INumericValue)
						((INumericValue)item.Value).System = (eMeasureSystem)this._measureSystem;
				}

				// Every CP is given Input direction, whatever the caller passed.
				item.Direction = eDirection.Input;
			}

			item.IsSystemVariable = isSystem;
			item.IsPermanent = isPermanent;
			item.Name = name;
			item.Type = type;
			item.SelfDocumentation = selfDoc;
			item.FunctionalBlock = block;
			item.LONIndex = lonIndex;
			// An item is on the network if it is a system variable or unbound.
			item.OnTheNetwork = isSystem || isUnbound;
			
			// Parsed self-documentation overrides applicability and scope. Without it, defaults
			// are chosen by kind.
			if(!String.IsNullOrEmpty(selfDoc))
			{
				// The cast in the else branch works for tuning CPs too, since they are
				// LONNetworkCPs.
				if(item is LONNetworkNV)
					ParseringSelfDocumentation((LONNetworkNV)item);
				else
					ParseringSelfDocumentation((LONNetworkCP)item);
			}
			else
			{
				if(item is LONNetworkTuningCP)
				{
					// Tuning CPs whose type NumericID is 49 or 52 get Device applicability; every
					// other tuning CP gets NetworkVariable. Both get Standard scope.
					if ( type.NumericID == Convert.ToInt32( "49" ) ||
						type.NumericID == Convert.ToInt32( "52" ) )
						item.Applicability = JALBERIO.Common.Network.LON.eLONApplicability.Device;
					else
						item.Applicability = JALBERIO.Common.Network.LON.eLONApplicability.NetworkVariable;

					((LONNetworkCP)item).Scope = JALBERIO.Common.Network.LON.eLONScopeCP.Standard;
				}
				else if(item is LONNetworkCP)
				{
					item.Applicability = JALBERIO.Common.Network.LON.eLONApplicability.FunctionalBlock;
					((LONNetworkCP)item).Scope = JALBERIO.Common.Network.LON.eLONScopeCP.LocalUnviolatable;
				}
			}
			
			return item;
		}

		/// <summary>
		/// Builds an "Item" element. Name, Index and IsSystem are always written; FuncBlockKey and
		/// PointKey are written only when a block or bound item exists. SelfDoc, Direction and SNVT
		/// are written only for the three listed profile types. FixedMap and BackwardCompatibility
		/// store the existing self-documentation, while FastMap rebuilds it.
		/// </summary>
		public XmlElement SaveNetworkItem( LONNetworkItem item, XmlDocument xmlDocument, LONProfile profile ) 
		{
			XmlElement element = (XmlElement) xmlDocument.CreateNode( System.Xml.XmlNodeType.Element, "Item", "" );
			XmlAttribute attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_NAME ) );
			attribute.Value = item.Name;

			attribute = element.Attributes.Append(xmlDocument.CreateAttribute( ATTRIBUTE_LON_INDEX ) );
			attribute.Value = Convert.ToString( item.LONIndex );

			attribute = element.Attributes.Append(xmlDocument.CreateAttribute( ATTRIBUTE_IS_SYSTEM ) );
			attribute.Value = item.IsSystemVariable ? "1" : "0";

			if(item.FunctionalBlock != null)
			{
				attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_FUNCTIONALBLOCKKEY ) );
				attribute.Value = Convert.ToString( item.FunctionalBlock.Key );
			}

			if(item.NetworkItem != null) 
			{
				attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_POINTKEY ) );
				attribute.Value = item.NetworkItem.PointKey; 
			}

			switch(profile.Type) 
			{
				case JALBERIO.Common.Network.LON.eLONProfileType.FixedMap:
					attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_SELFDOC ) ); 
					attribute.Value = item.SelfDocumentation;

					attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_DIRECTION ) );
					attribute.Value = item.Direction == eDirection.Input ? "Input" : "Output";

					attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_SNVT ) );
					attribute.Value = Convert.ToString(item.Type.NumericID);
					break;
				case JALBERIO.Common.Network.LON.eLONProfileType.BackwardCompatibility:
					attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_SELFDOC ) ); 
					attribute.Value = item.SelfDocumentation;

					attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_DIRECTION ) );
					attribute.Value = item.Direction == eDirection.Input ? "Input" : "Output";

					attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_SNVT ) );
					attribute.Value = Convert.ToString(item.Type.NumericID);
					break;
				case JALBERIO.Common.Network.LON.eLONProfileType.FastMap:
					attribute = element.Attributes.Append( element.OwnerDocument.CreateAttribute( ATTRIBUTE_SELFDOC ) );
					attribute.Value = item.IsPermanent ? //Assuming just 2 types of networkitem
										BuildSelfDocumentation((LONNetworkCP)(item), profile) :
										BuildSelfDocumentation((LONNetworkNV)(item), profile);

					attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_DIRECTION ) );
					attribute.Value = item.Direction == eDirection.Input ? "Input" : "Output";

					attribute = element.Attributes.Append( xmlDocument.CreateAttribute( ATTRIBUTE_SNVT ) );
					attribute.Value = Convert.ToString(item.Type.NumericID);
					break;
			}

			// StorageClass comes from the runtime type, not from IsPermanent.
			attribute = element.Attributes.Append( element.OwnerDocument.CreateAttribute( ATTRIBUTE_STORAGECLASS ) );
			attribute.Value = item is LONNetworkNV ? "NV" : "CP";

			if(item is LONNetworkCP) 
			{	
				// RawValue is the inverse of the hex decoding in the typed builder, written only
				// when both type and value are set.
				if(item.Type != null && item.Value != null) 
				{
					attribute = element.Attributes.Append( element.OwnerDocument.CreateAttribute( ATTRIBUTE_RAWVALUE ) );
					attribute.Value = JALBERIO.FX.ExportManager.ByteToHex(Converter.ValueToRaw(item.Type, item.Value, true));
				}
			}
			
			// The LinkedNVs wrapper is created lazily on the first on-network linked NV, so a
			// tuning CP with none writes no wrapper. Each linked NV stores both Name and Index,
			// and pBuildTuningList prefers Index when reading.
			if(item is LONNetworkTuningCP) 
			{	
				XmlElement elementLinkedItem = null;
				LONNetworkNV nv;
				for( int index = 0; index < ((LONNetworkTuningCP)item).LinkedItem.Count; index++ )
				{
					nv = (LONNetworkNV)((LONNetworkTuningCP)item).LinkedItem[index];
					if(nv.OnTheNetwork) 
					{
						if(elementLinkedItem == null)
						{
							elementLinkedItem = (XmlElement) element.OwnerDocument.CreateNode( System.Xml.XmlNodeType.Element, XML_LINKEDITEMS, "" );
							element.AppendChild( elementLinkedItem );
						}
						XmlElement elementLinkedNv = (XmlElement) elementLinkedItem.OwnerDocument.CreateNode( System.Xml.XmlNodeType.Element, XML_LINKEDITEM, "" );
						
						attribute = elementLinkedNv.Attributes.Append( element.OwnerDocument.CreateAttribute( ATTRIBUTE_NAME ) );
						attribute.Value = nv.Name;
						attribute = elementLinkedNv.Attributes.Append( element.OwnerDocument.CreateAttribute( ATTRIBUTE_LON_INDEX ) );
						attribute.Value = nv.LONIndex.ToString();
				
						elementLinkedItem.AppendChild(elementLinkedNv);
					}
				}
			}
			return element;
		}


		/// <summary>
		/// Never returns null; a missing attribute yields "", which is why callers compare against
		/// "".
		/// </summary>
		private string pReadAttribute(XmlElement element, string attributeName) 
		{
			string ret = "";
			if(element.Attributes[attributeName] != null) 
				ret = element.Attributes[attributeName].Value;
			return ret;
		}

		/// <summary>
		/// Reads comma fields: [0] applicability number, [1] selector, first character of [2] as
		/// scope, [3] resource index, and [6] as "min:max" when more than 6 fields exist. For
		/// example, "3,4.7,0\x80,27,2,1" gives applicability 3, Select "4.7", scope 0 and resource
		/// index 27, leaving Min and Max unchanged. Any parse failure is swallowed, keeping fields
		/// already assigned.
		/// </summary>
		public void ParseringSelfDocumentation(LONNetworkCP item) 
		{
			string selfDoc = item.SelfDocumentation;
			string[] arr = selfDoc.Split(CP_SELFDOC_SEPARATOR);
			if(!String.IsNullOrEmpty(selfDoc) && selfDoc != "")
			{
				try
				{
					item.Applicability = (JALBERIO.Common.Network.LON.eLONApplicability)Convert.ToUInt32(arr[0]);
					item.Select = arr[1];
					item.Scope = (JALBERIO.Common.Network.LON.eLONScopeCP)Convert.ToUInt32(arr[2].Substring(0,1));  //Scope is "[112]\x80, ....".
					item.ResourceIndex = Convert.ToInt32(arr[3]);
					if(arr.Length > 6) 
					{	
						string[] minmaxs = arr[6].Split(':');
						item.Min = Convert.ToInt32(minmaxs[0]);
						item.Max = Convert.ToInt32(minmaxs[1]);
					}
				}
				catch 
				{
				}
			}
		}

		/// <summary>
		/// Parsing errors are swallowed, so a malformed NV self-documentation leaves the item as
		/// built.
		/// </summary>
		public void ParseringSelfDocumentation(LONNetworkNV item) 
		{
			try
			{
				Utility.ParseSelfDocumentation(item);
			}
			catch 
			{
			}
		}
		
		/// <summary>
		/// Calls AssignResourceIndex first so ResourceIndex is current. The output is
		/// applicability, selector, scope plus flag, resource index, type length, then "1". For
		/// example, with linked on-network NVs 4 and 7, scope 0, resource index 27 and length 2,
		/// the result is "A,4.7,0\x80,27,2,1", where A is the applicability number.
		/// </summary>
		public string BuildSelfDocumentation( LONNetworkCP item, LONProfile profile )
		{
			Utility.AssignResourceIndex( profile );

			string ret = Convert.ToString( Convert.ToInt32( item.Applicability ) ) + CP_SELFDOC_SEPARATOR;
			switch(item.Applicability)
			{
				// Device applicability leaves the selector field empty.
				case JALBERIO.Common.Network.LON.eLONApplicability.Device: ret += CP_SELFDOC_SEPARATOR;
					break;
				case JALBERIO.Common.Network.LON.eLONApplicability.FunctionalBlock:
					// The selector is the block's position in the profile, so a FunctionalBlock CP
					// needs a non-null block.
					int index = profile.GetFunctionalBlockIndex(item.FunctionalBlock.Key);
					ret += (Convert.ToString(index) + CP_SELFDOC_SEPARATOR);
					break;
				case JALBERIO.Common.Network.LON.eLONApplicability.NetworkVariable:
					if(item is LONNetworkTuningCP)
					{
						int memberIndex = -1;
						List<int> memberIndexes = new List<int>();
						for(int i = 0; i < ((LONNetworkTuningCP)item).LinkedItem.Count; i++)
						{
							if(((LONNetworkTuningCP)item).LinkedItem[i].OnTheNetwork)
							{
								memberIndex = ((LONNetworkTuningCP)item).LinkedItem[i].LONIndex;
								memberIndexes.Add(memberIndex);
								memberIndex = -1;
							}
						}

						// Indexes are joined by dots, with a comma after the last one. With no
						// on-network links, the selector stays empty.
						if(memberIndexes.Count > 0)
						{
							for (int i = 0; i < memberIndexes.Count; i++)
							{
								ret += Convert.ToString(memberIndexes[i]); 
								ret += i == (memberIndexes.Count - 1) ? CP_SELFDOC_SEPARATOR : CP_SELECTOR_SEPARATOR;
							}
						}
						else
							ret += CP_SELFDOC_SEPARATOR;
					}
					else
						ret += CP_SELFDOC_SEPARATOR;
					break;
			}

			ret += Convert.ToString(Convert.ToInt32(item.Scope));
			ret += CP_SELFDOC_FLAG;
			ret += CP_SELFDOC_SEPARATOR;
			ret += Convert.ToString(item.ResourceIndex) + CP_SELFDOC_SEPARATOR;

			// A bound CP reports the length of its network item's type rather than its own.
			if(item.NetworkItem != null)
				ret += Convert.ToString(((IItem)item.NetworkItem).Type.Length) + CP_SELFDOC_SEPARATOR;
			else
				ret += Convert.ToString(item.Type.Length) + CP_SELFDOC_SEPARATOR;

			ret += "1";

			return ret;
		}

		public string BuildSelfDocumentation( LONNetworkNV item, LONProfile profile )
		{
			string ret = "";
			int fbIndex = -1;

			if ( item.FunctionalBlock != null )
				fbIndex = profile.GetFunctionalBlockIndex( item.FunctionalBlock.Key );
			
			LONNetworkNV nv = item;
			if ( nv.IsSystemVariable ) 
			{
				LONDeviceCaps devCaps = (LONDeviceCaps)profile.DeviceCapabilities;
				foreach ( LONNetworkNV sysNV in devCaps.SystemNVs )
				{
					if ( sysNV.Type.NumericID == nv.Type.NumericID )
					{
						return ( sysNV.SelfDocumentation );
					}
				}
			}      
			ret = "";

			if ( item.FBIndex != -1 )
				ret = "@" + Convert.ToString( fbIndex ) + "|" + Convert.ToString( item.FBIndex );
				
			return ret;
		}


		/// <summary>
		/// Index is preferred; Name is used only when the Index attribute is absent. Any per-entry
		/// failure, such as a non-numeric index or a missing Name, is swallowed and that entry is
		/// skipped.
		/// </summary>
		private void pBuildTuningList(LONProfile profile, LONNetworkTuningCP item, XmlElement element)
		{
			XmlNodeList linkedItems = element.SelectNodes(string.Format("{0}/{1}", XML_LINKEDITEMS, XML_LINKEDITEM));
			string name;
			LONNetworkItem nvItem = null;

			for(int i = 0; i < linkedItems.Count; i++) 
			{
				try 
				{
					string index = "";
					if(linkedItems[i].Attributes[ATTRIBUTE_LON_INDEX] != null)
					{
						index = linkedItems[i].Attributes[ATTRIBUTE_LON_INDEX].Value;
						nvItem = Utility.GetLonNVFromLonIndex( profile, Int32.Parse(index) );
					}
					if ( index == "" )
					{
						name = linkedItems[i].Attributes[ATTRIBUTE_NAME].Value;
						nvItem = Utility.GetLONNetworkItemFromLONName(profile, name);
					}
					
					// Lookups that resolve to null or to a non-NV item are not linked.
					if( nvItem != null && nvItem is LONNetworkNV) 
						item.LinkedItem.Add((LONNetworkNV)nvItem);
				}
				catch 
				{
				}
			}
		}

		/// <summary>
		/// Returns true only with at least four fields, a scope digit of "0", and a fourth field of
		/// 27, 48, 49 or 52. For example, "1,,0\x80,48" returns true.
		/// </summary>
		private bool pIsTuningCP(string selfDoc) 
		{			
			string[] arr = selfDoc.Split(CP_SELFDOC_SEPARATOR);
			if(arr.Length > 3) 
			{
				if(arr[2].Substring(0,1) == "0") 
				{
					if(arr[3] == "27" || arr[3] == "48" || arr[3] == "49" || arr[3] == "52") 
					{
						return true;
					}
				}
			}
			return false;
		}
	}
}
