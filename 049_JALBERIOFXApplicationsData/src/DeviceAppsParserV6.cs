/*
 * Reads the device-applications section of a configuration XML document and replays it into the
 * device-apps builder that the generic builder exposes. Parse walks each DeviceApplication element
 * in document order. For each one it adds the device app, then its profile inputs and outputs,
 * then its app objects, descending into macro objects recursively. Connections and continuations
 * are only collected into shared lists at that stage. After every device app has been read, along
 * with the top-level Configuration connections and continuations, Parse adds the collected links,
 * builds continuations when the parse context loads graphic symbols, and finally signals the
 * builder that parsing is complete. Because links are added only after all elements, a link may
 * name an element declared later in the document.
 */
using System;
using System.Xml.XPath;
using System.Collections.Generic;

using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application.Data;
using JALBERIO.Utilities.Drawing;

using JALBERIO.FX.Common.Drawing;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Section parser for device applications, chosen for documents from version 6.0.0 with no
	/// upper bound.
	/// </summary>
	public class DeviceAppsParserV6 : ISectionParser
	{
		#region fields

		private const string K_INPUT_PREFIX = @"\RIN\";
		private const string K_OUTPUT_PREFIX = @"\ROU\";

		#endregion

		#region properties

		public eApdSectionID ApdSectionID
		{
			get
			{
				return eApdSectionID.DeviceApplications;
			}
		}

		public Version FromVersion
		{
			get
			{
				return new Version( 6, 0, 0 );
			}
		}

		public Version ToVersion
		{
			get
			{
				// Every part is Int32.MaxValue, so any version at or above 6.0.0 falls in this
				// parser's range.
				return new Version( Int32.MaxValue, Int32.MaxValue, Int32.MaxValue );
			}
		}

		#endregion

		#region methods

		public virtual void Parse( XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler )
		{
			IDeviceAppsBuilder oDevAppsBuilder = oUnknownBuilder.QueryInterface< IDeviceAppsBuilder >();
			// Without a device-apps builder the section is skipped entirely and nothing is added.
			if ( oDevAppsBuilder == null ) { return; }

			XPathNodeIterator oConnectionIt = null;
			XPathNodeIterator oContinuationIt = null;
			IList< LinkInfo > oLinkInfoList = new List< LinkInfo >();
			IList< ContinuationInfo > oContInfoList = new List< ContinuationInfo >();

			XPathNavigator oNavigatorRoot = oXPathDocument.CreateNavigator();
			XPathNodeIterator oRootIterator = oNavigatorRoot.Select( "Configuration/DeviceApplications/DeviceApplication" );
			// The document version is handed down to the lookup of special-object parsers in
			// pParseAppObjects.
			Version oApdVersion = ApdManager.GetApdVersion( oXPathDocument );

			// task 진행 상황 진행 이벤트 업데이트
			int _taskCount = 1; // 1 : 장비 전용 Task 에 해당하는 num

			while ( oRootIterator.MoveNext() ) 
			{
				// task 진행 상황 진행 이벤트 업데이트
				if ( oParseEventHandler != null ) { 
					// _taskCount is never changed in the loop, so the same count of 1 is reported
					// for every device application.
					oParseEventHandler.HandleEvent( 
						eParseEvent.ProgressParseDeviceAppStarted, 
						_taskCount ); 
				}

				// 장치 어플리케이션 Paring
				string strUserName		= oRootIterator.Current.GetAttribute( "UserName", "" );
				string strDevAppKey		= oRootIterator.Current.GetAttribute( "Key", "" );
				string strN2Address		= oRootIterator.Current.GetAttribute( "N2Address", "" );
				// The local bus key is always passed to AddDeviceApp as an empty string.
				string strN2LocalBusKey = "";

				// GetAttribute yields an empty string for a missing attribute, and Convert.ToInt32
				// throws FormatException on that or on any non-numeric text, so N2Address must be
				// present and an integer.
				Int32  nN2Address = Convert.ToInt32( strN2Address );

				// Each DeviceApplication must contain Device and GraphicInfos children, because
				// SelectSingleNode returns null otherwise and the following GetAttribute call
				// would fail.
				XPathNavigator oNavigatorDeviceType = oRootIterator.Current.SelectSingleNode( "Device" );
				string strApplicationType				= oNavigatorDeviceType.GetAttribute( "Name", "" );
				string strDocumentFirmwareVersion		= oNavigatorDeviceType.GetAttribute( "FwVersion", "" );

				XPathNavigator oNavigatorDevApp = oRootIterator.Current.SelectSingleNode( "GraphicInfos" );
				string strLocation = oNavigatorDevApp.GetAttribute( "Location", "" );
				GraphicPoint oClipPoint = GraphicPoint.Parse(strLocation);

				IHandle< IContainerElement > oHandleDevApp =
					oDevAppsBuilder.AddDeviceApp( strDevAppKey, strUserName, strN2LocalBusKey, strApplicationType, strDocumentFirmwareVersion, nN2Address, oClipPoint );
				                                                              
				// Device inputs and outputs are added before the app objects, and connections come
				// after both.
				pParseDevAppProfile( oRootIterator.Current, strDevAppKey, oHandleDevApp, oDevAppsBuilder, oLinkInfoList, oParseContext );

				pParseAppObjects( oRootIterator.Current, strDevAppKey, oHandleDevApp, oDevAppsBuilder, oLinkInfoList, oContInfoList, oParseContext, oApdVersion );

				// These connections only land in oLinkInfoList; they become builder links in the
				// loop near the end of Parse.
				oConnectionIt = oRootIterator.Current.Select( "Connections/Connection" );
				pParseConnections( oConnectionIt, oHandleDevApp, oDevAppsBuilder, oLinkInfoList, oParseContext );

				oContinuationIt = oRootIterator.Current.Select( "Continuations/Continuation" );
				// Count does not move the iterator, so it is stored still before its first node
				// and pBuildContinuations can walk it later; device apps without continuations add
				// no entry.
				if ( oContinuationIt.Count > 0 ) {
					oContInfoList.Add( new ContinuationInfo( oHandleDevApp, oContinuationIt ) );
				}
			}

			oConnectionIt = oNavigatorRoot.Select( @"Configuration/Connections/Connection" );
			// A null container marks connections declared at configuration level rather than
			// inside a device app.
			pParseConnections( oConnectionIt, null, oDevAppsBuilder, oLinkInfoList, oParseContext );
			
			oContinuationIt = oNavigatorRoot.Select( @"Configuration/Continuations/Continuation" );
			if ( oContinuationIt.Count > 0 ) {
				// The null handle is passed on as the parent for continuation masters and slaves
				// declared at configuration level.
				oContInfoList.Add( new ContinuationInfo( null, oContinuationIt ) );
			}

			foreach ( LinkInfo oLinkInfo in oLinkInfoList )
			{
				// ExtraPoints strings are turned into paths only here, when the link is actually
				// added.
				IGraphicPath pGraphicPath = GraphicPath.Parse( oLinkInfo.ExtraPoints );
				oDevAppsBuilder.AddLink( oLinkInfo.SourceKey, oLinkInfo.TargetKey, pGraphicPath );
			}

			// When graphic symbols are not loaded, the collected continuations are dropped and
			// only links remain.
			if ( oParseContext.LoadGraphicSymbols ) {
				pBuildContinuations( oContInfoList, oDevAppsBuilder );
			}
			// 파싱이 완료되었음을 디파인드 컨테이너로 알려주어 2차 파싱을 할수 있도록 한다.
			oDevAppsBuilder.ParsingCompletedEventHandler();
		}

		/// <summary>
		/// Records each Connection as a LinkInfo of source key, target key and the raw ExtraPoints
		/// of its GraphicInfos child; the builder link is created later by Parse. Every Connection
		/// needs a GraphicInfos child.
		/// </summary>
		protected void pParseConnections( XPathNodeIterator oIteratorConnection, IHandle< IContainerElement > oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder, IList< LinkInfo > oLinkInfoList, IParseContext oParseContext )
		{
			while ( oIteratorConnection.MoveNext() )
			{
				string strSourceKey			= oIteratorConnection.Current.GetAttribute( "SourceKey", "" );
				string strTargetKey			= oIteratorConnection.Current.GetAttribute( "TargetKey", "" );

				XPathNavigator oNAvigatorLink	= oIteratorConnection.Current.SelectSingleNode( "GraphicInfos" );
				string			strExtraPoints		= oNAvigatorLink.GetAttribute( "ExtraPoints", "" );

				LinkInfo pLinkInfo = new LinkInfo( strSourceKey, strTargetKey, strExtraPoints );
				oLinkInfoList.Add( pLinkInfo );
			}
		}

		/// <summary>
		/// For each collected iterator, each Continuation yields one master plus, for every Slave,
		/// one slave and one link per Target, all under the container stored with that iterator.
		/// The stored iterators are advanced to their end here, so each list can be built only
		/// once.
		/// </summary>
		protected void pBuildContinuations( IEnumerable< ContinuationInfo > oContInfoList, IDeviceAppsBuilder oDevAppsBuilder )
		{
			foreach ( ContinuationInfo pContInfo in oContInfoList )
			{
				XPathNodeIterator oContIt = pContInfo.IteratorContinuation;
				IHandle< IContainerElement > oParentHandle = pContInfo.HandleContainer;
				// contNavigator
				while ( oContIt.MoveNext() ) 
				{
					XPathNavigator oContNavigator = oContIt.Current;

					string strContinuationId	= oContNavigator.GetAttribute( "Id", "" );
					string strContinuationName	= oContNavigator.GetAttribute( "Name", "" );

					XPathNavigator oMasterNavigator = oContNavigator.SelectSingleNode( "Master" );
					string strMasterKey		= oMasterNavigator.GetAttribute( "SourceKey", "" );

					XPathNavigator oGraphicNavigator= oMasterNavigator.SelectSingleNode( "GraphicInfos" );
					string strMasterExtraPoints		= oGraphicNavigator.GetAttribute( "ExtraPoints", "" );
					GraphicPath oMasterExtraPoints  = GraphicPath.Parse( strMasterExtraPoints );
					string strMasterLocation		= oGraphicNavigator.GetAttribute( "Location", "" );
					GraphicPoint oMasterLocation    = GraphicPoint.Parse( strMasterLocation );

					IHandle<IContinuationMaster> oContMasterHandle = 
						oDevAppsBuilder.AddContinuationMaster( 
							oParentHandle, 
							strContinuationName, 
							strContinuationId, 
							oMasterLocation, 
							oMasterExtraPoints );
					// A Master without a SourceKey still gets a master element, only without its
					// incoming link.
					if ( !string.IsNullOrEmpty( strMasterKey ) ) {
						oDevAppsBuilder.AddContinuationMasterLink( oParentHandle, oContMasterHandle, strMasterKey );
					}

					XPathNodeIterator oSlavesIt = oContNavigator.Select( "Slaves/Slave" );
					while ( oSlavesIt.MoveNext() )
					{
						XPathNavigator oSlaveNavigator	= oSlavesIt.Current;
											
						XPathNavigator oSlaveGNavigator	= oSlaveNavigator.SelectSingleNode( "GraphicInfos" );
						string strSlaveLocation			= oSlaveGNavigator.GetAttribute( "Location", "" );
						GraphicPoint oSlaveLocation		= GraphicPoint.Parse( strSlaveLocation );

						// The slave is tied to its master through the continuation Id string, not
						// through the master handle.
						IHandle<IContinuationSlave> oContSlaveHandle =
							oDevAppsBuilder.AddContinuationSlave( 
								oParentHandle, 
								strContinuationId, 
								oSlaveLocation );

						XPathNodeIterator oTargetsIt = oSlaveNavigator.Select( "Targets/Target" );
						while ( oTargetsIt.MoveNext() )
						{
							XPathNavigator oTargetNavigator = oTargetsIt.Current;
							string strTargetKey					= oTargetNavigator.GetAttribute( "Key", "" );
                            
							XPathNavigator oTargetGNavigator    = oTargetNavigator.SelectSingleNode( "GraphicInfos" );
							string strTargetExtraPoints			= oTargetGNavigator.GetAttribute( "ExtraPoints", "" );

							// Each target link carries its own path parsed from that target's
							// GraphicInfos ExtraPoints.
							oDevAppsBuilder.AddContinuationSlaveLink( 
								oParentHandle, 
								oContSlaveHandle, 
								strTargetKey, 
								GraphicPath.Parse( strTargetExtraPoints ) );
						}
					}
				}
			}
		}

		/// <summary>
		/// Adds every AppObject under the given container in one of three ways. SwIds the registry
		/// marks special go to a registered parser chosen by SwId and document version. An O_Macro
		/// becomes a container whose own AppObjects, Connections and Continuations are read by
		/// recursion with the macro handle. Anything else becomes a plain app object. Macros may
		/// nest to any depth, and the link and continuation lists are shared across all levels.
		/// </summary>
		protected void pParseAppObjects( XPathNavigator oNavigatorContainerElement, string strParentKey, IHandle<IContainerElement> oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder, 
			IList< LinkInfo > oLinkInfoList, IList< ContinuationInfo > oContInfoList, IParseContext oParseContext, Version oVersion )
		{
			XPathNodeIterator oAppObjectsIt = oNavigatorContainerElement.Select( "AppObjects/AppObject" );

			while ( oAppObjectsIt.MoveNext() )
			{
				XPathNavigator oNavigatorAppObj = oAppObjectsIt.Current;
				string strAppObjKey				= oNavigatorAppObj.GetAttribute( "Key", "" );
				string strSwId					= oNavigatorAppObj.GetAttribute( "SwId", "" );

				// Special objects skip ParseAppObjectHeader; their registered parser reads the
				// node itself and returns the handle that the profile is applied to.
				if ( ParserRegistry.GetInstance().IsSpecialObject( strSwId ) )
				{
					ISpecialObjectParser oSpecialObjectParser = ParserRegistry.GetInstance().Find( strSwId, oVersion );
					IHandle<IApplicationElement> oHandleSpecialObj = oSpecialObjectParser.Parse( oHandleContainer, strAppObjKey, oNavigatorAppObj, oDevAppsBuilder );
					
					pParseAppObjectProfile( oNavigatorAppObj, strAppObjKey, oHandleSpecialObj, oDevAppsBuilder );
				}
				else
				{
					string		strUserName;
					Int32		nExecOrderWeight;
					GraphicPoint oGraphicPoint;
					
					ParseAppObjectHeader( oNavigatorAppObj, out strUserName, out nExecOrderWeight, out oGraphicPoint );

					// The comparison ignores case, so "o_macro" and "O_MACRO" are both treated as
					// macros.
					if ( string.Compare( strSwId, "O_Macro", true ) != 0 )
					{
						IHandle<IApplicationElement> oHandleAppObj =
							oDevAppsBuilder.AddAppObject(
								oHandleContainer,
								nExecOrderWeight,
								strSwId,
								strAppObjKey,
								strUserName,
								oGraphicPoint );
						pParseAppObjectProfile( oNavigatorAppObj, strAppObjKey, oHandleAppObj, oDevAppsBuilder );
					}
					else
					{
						IHandle<IContainerElement> oHandleMacroObj =
							oDevAppsBuilder.AddMacroObject(
								oHandleContainer,
								nExecOrderWeight,
								strSwId,
								strAppObjKey,
								strUserName,
								oGraphicPoint );

						// The macro's inputs and outputs are added before its child objects and
						// connections.
						pParseMacroProfile( oNavigatorAppObj, strAppObjKey, oHandleMacroObj, oDevAppsBuilder, oLinkInfoList, oParseContext );

						// 매크로 객체라면 재귀적인 방식으로 매크로 하위의 App을 뽑아낸다.
						pParseAppObjects( oNavigatorAppObj, strAppObjKey, oHandleMacroObj, oDevAppsBuilder, oLinkInfoList, oContInfoList, oParseContext, oVersion );

						// Connections를 뽑아낸다.
						XPathNodeIterator oConnectionIt = oNavigatorAppObj.Select( "Connections/Connection" );
						// Connections inside a macro join the same shared list as top-level ones
						// and are added after the whole document is read.
						pParseConnections( oConnectionIt, oHandleMacroObj, oDevAppsBuilder, oLinkInfoList, oParseContext );

						// Continuations를 뽑아낸다.
						XPathNodeIterator oContinuationIt = oNavigatorAppObj.Select( "Continuations/Continuation" );
						if ( oContinuationIt.Count > 0 ) {
							// The macro handle becomes the parent for these continuations once
							// pBuildContinuations runs.
							oContInfoList.Add( new ContinuationInfo( oHandleMacroObj, oContinuationIt ) );
						}
					}
				}
			}
		}

		/// <summary>
		/// Applies each Profile attribute as a name/value pair through UpdateAttribute, then
		/// updates only the visibility flag of each existing output key. Inputs are not read here.
		/// </summary>
		protected void pParseAppObjectProfile( XPathNavigator oNavigatorAppObj, string strAppObjKey, IHandle<IApplicationElement> oHandleElement, IDeviceAppsBuilder oDevAppsBuilder )
		{	
			XPathNodeIterator oPropertyIt = oNavigatorAppObj.Select("Profile/Attributes/Attribute");
			while ( oPropertyIt.MoveNext() )
			{
				string strName	= oPropertyIt.Current.GetAttribute( "Name", "" );
				string strValue = oPropertyIt.Current.GetAttribute( "Value", "" );
				oDevAppsBuilder.UpdateAttribute( oHandleElement, strName, strValue );
			}
			oPropertyIt = null;

			// desc : else ( 버전 5  : n2, na, nc, nco, nct, nd, no, nr 경우 )
			XPathNodeIterator oOutputIt = oNavigatorAppObj.Select("Profile/Outputs/Output");
			while ( oOutputIt.MoveNext() )
			{
				string strKey		= oOutputIt.Current.GetAttribute( "Key", "" );
				string strIsUIVisible  = oOutputIt.Current.GetAttribute( "IsUIVisible", "" );
				bool bIsUIVisible	= JALBERIO.Utilities.Converters.BaseConverter.NumericStringToBool(strIsUIVisible);
				oDevAppsBuilder.UpdateOutput( oHandleElement, strKey, bIsUIVisible );
			}
		}

		/// <summary>
		/// Adds each macro input with its key, name, type string, location and presentation order,
		/// then each output with key, name, location and order.
		/// </summary>
		protected void pParseMacroProfile( XPathNavigator oNavigatorMacro, string strMacroKey, IHandle<IContainerElement> oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder, IList< LinkInfo > oLinkInfoList, IParseContext oParseContext )
		{
			XPathNodeIterator oInputIt = oNavigatorMacro.Select( "Profile/Inputs/Input" );
			while ( oInputIt.MoveNext() )
			{
				XPathNavigator oNavigatorInput	= oInputIt.Current;
				string strName					= oNavigatorInput.GetAttribute( "Name", "" );
				string strKey					= oNavigatorInput.GetAttribute( "Key", "" );
				string strIsUIVisible			= oNavigatorInput.GetAttribute( "IsUIVisible", "" );
				bool bIsUIVisible				= JALBERIO.Utilities.Converters.BaseConverter.NumericStringToBool(strIsUIVisible);

				XPathNavigator oGraphicNavigator= oNavigatorInput.SelectSingleNode( "GraphicInfos" );
				string strGLocation				= oGraphicNavigator.GetAttribute( "Location", "" );
				string strGPresentationOrder	= oGraphicNavigator.GetAttribute( "PresentationOrder", "" );
				GraphicPoint oGLocation			= GraphicPoint.Parse(strGLocation);

				string strType					= oNavigatorInput.GetAttribute( "Type", "" );

				// A missing or empty PresentationOrder means 0, so an absent attribute gives 0 and
				// "3" gives 3; non-numeric text throws FormatException.
				int nGPresentationOrder = 0;
				if ( !string.IsNullOrEmpty( strGPresentationOrder ) ) {
					nGPresentationOrder = Convert.ToInt32( strGPresentationOrder );
				}

				oDevAppsBuilder.AddMacroInput( 
					oHandleContainer,
					strKey,
					strName,
					strType,
					oGLocation, 
					nGPresentationOrder );
			}
			oInputIt = null;

			XPathNodeIterator oOutputic = oNavigatorMacro.Select( "Profile/Outputs/Output" );
			while ( oOutputic.MoveNext() ) 
			{
				XPathNavigator oNavigatorOutput	= oOutputic.Current;
				string strName					= oNavigatorOutput.GetAttribute( "Name", "" );
				string strKey					= oNavigatorOutput.GetAttribute( "Key", "" );
				string strType                  = oNavigatorOutput.GetAttribute( "Type", "" );
				string strIsUIVisible			= oNavigatorOutput.GetAttribute( "IsUIVisible", "" );
				bool bIsUIVisible				= JALBERIO.Utilities.Converters.BaseConverter.NumericStringToBool(strIsUIVisible);

				XPathNavigator oGraphicNavigator= oNavigatorOutput.SelectSingleNode( "GraphicInfos" );
				string strGLocation				= oGraphicNavigator.GetAttribute( "Location", "" );
				string strGPresentationOrder	= oGraphicNavigator.GetAttribute( "PresentationOrder", "" );

				int nGPresentationOrder = 0;
				if ( !string.IsNullOrEmpty( strGPresentationOrder ) ) {
					nGPresentationOrder = Convert.ToInt32( strGPresentationOrder );
				}
				GraphicPoint oGLocation	        = GraphicPoint.Parse(strGLocation);

                oDevAppsBuilder.AddMacroOutput(oHandleContainer, strKey, strName, oGLocation, nGPresentationOrder);
			}
		}

		/// <summary>
		/// Adds every profile input and output of a device app as a device item. Inputs carry a
		/// type built from the type string, an optional initial value and a permanent flag. Outputs
		/// carry a type only.
		/// </summary>
		protected void pParseDevAppProfile( XPathNavigator oNavigatorDevApp, string strDevAppKey, IHandle<IContainerElement> oHandleDevApp, IDeviceAppsBuilder oDevAppsBuilder, IList<LinkInfo> oLinkInfoList, IParseContext oParseContext )
		{
            // Input Profile 정보 파싱
            XPathNodeIterator oInputIt = oNavigatorDevApp.Select("Profile/Inputs/Input");
			while ( oInputIt.MoveNext() ) 
			{
				XPathNavigator oNavigatorInput	= oInputIt.Current;
                string strName                  = oNavigatorInput.GetAttribute("Name", "");
				string strKey					= oNavigatorInput.GetAttribute( "Key", "" );
				string strType					= oNavigatorInput.GetAttribute( "Type", "" );
				string strValue					= oNavigatorInput.GetAttribute( "Value", "" );
				string strPermanent				= oNavigatorInput.GetAttribute( "Permanent", "" );
				string strIsUIVisible			= oNavigatorInput.GetAttribute( "IsUIVisible", "" );
				bool bPermanent                 = JALBERIO.Utilities.Converters.BaseConverter.NumericStringToBool(strPermanent);
				bool bIsUIVisible				= JALBERIO.Utilities.Converters.BaseConverter.NumericStringToBool(strIsUIVisible);

				XPathNavigator oGraphicNavigator= oNavigatorInput.SelectSingleNode( "GraphicInfos" );
				string strGLocation				= oGraphicNavigator.GetAttribute( "Location", "" );
				string strGPresentationOrder	= oGraphicNavigator.GetAttribute( "PresentationOrder", "" );
				GraphicPoint oGLocation			= GraphicPoint.Parse(strGLocation);

				int nGPresentationOrder = 0;
				if ( !string.IsNullOrEmpty( strGPresentationOrder ) ) {
					nGPresentationOrder = Convert.ToInt32( strGPresentationOrder );
				}
			
				IType  oType  = null;
				IValue oValue = null;
				// An empty Type leaves oType null, and the item is added without a type.
				if( !string.IsNullOrEmpty( strType ) ) {
					oType = TypeBuilder.GetInstance().Build( strType );
				}
				// The value is created by the built type, so a Value attribute only works together
				// with a Type.
				if( !string.IsNullOrEmpty( strValue ) ) {
					oValue = oType.CreateValue( strValue );
				}

				oDevAppsBuilder.AddDeviceItem( oHandleDevApp, strKey, strName, eDirection.Input, bPermanent, oType, oValue, bIsUIVisible,	oGLocation, nGPresentationOrder );
			}
			oInputIt = null;

            // Output Profile 정보 파싱
            XPathNodeIterator oOutputic = oNavigatorDevApp.Select("Profile/Outputs/Output");
            while (oOutputic.MoveNext()) 
			{
				XPathNavigator oNavigatorOutput	= oOutputic.Current;
                string strName                  = oNavigatorOutput.GetAttribute("Name", "");
				string strKey					= oNavigatorOutput.GetAttribute( "Key", "" );
				string strType                  = oNavigatorOutput.GetAttribute( "Type", "" );
				string strIsUIVisible			= oNavigatorOutput.GetAttribute( "IsUIVisible", "" );
				bool bIsUIVisible				= JALBERIO.Utilities.Converters.BaseConverter.NumericStringToBool(strIsUIVisible);

				XPathNavigator oGraphicNavigator= oNavigatorOutput.SelectSingleNode( "GraphicInfos" );
				string strGLocation				= oGraphicNavigator.GetAttribute( "Location", "" );
				string strGPresentationOrder	= oGraphicNavigator.GetAttribute( "PresentationOrder", "" );

				int nGPresentationOrder = 0;
				if ( !string.IsNullOrEmpty( strGPresentationOrder ) ) {
					nGPresentationOrder = Convert.ToInt32( strGPresentationOrder );
				}
				GraphicPoint oGLocation	        = GraphicPoint.Parse(strGLocation);

                IType oType = null;
				if ( !string.IsNullOrEmpty( strType ) ) {
					oType = TypeBuilder.GetInstance().Build( strType );
				}

				// Outputs are always added as non-permanent and with no value.
				oDevAppsBuilder.AddDeviceItem(oHandleDevApp, strKey, strName, eDirection.Output, false, oType, null, bIsUIVisible, oGLocation, nGPresentationOrder);
			}
		}
	
		#endregion

		#region helpers

		/// <summary>
		/// Reads the common header of a non-special app object: UserName, ExecOrderWeight and the
		/// Location in its GraphicInfos child. ExecOrderWeight must be an integer, since an empty
		/// or missing attribute makes Convert.ToInt32 throw FormatException.
		/// </summary>
		internal static void ParseAppObjectHeader( XPathNavigator oNavigatorAppObject, 
			out string strUserName, 
			out int	nExecOrderWeight, 
			out GraphicPoint oGraphicPoint )
		{
			// 장치 어플리케이션 AppObject Type 별 Paring
			strUserName						= oNavigatorAppObject.GetAttribute( "UserName", "" );
			string strExecOrderWeight		= oNavigatorAppObject.GetAttribute( "ExecOrderWeight", "" );
			nExecOrderWeight				= Convert.ToInt32( strExecOrderWeight );

			// Graphic 공통정보 추출
			XPathNavigator oNavigatorGraphic	= oNavigatorAppObject.SelectSingleNode( "GraphicInfos" );
			string strLocation					= oNavigatorGraphic.GetAttribute( "Location", "" );
			oGraphicPoint						= GraphicPoint.Parse(strLocation);
		}

		#endregion
	}
}
