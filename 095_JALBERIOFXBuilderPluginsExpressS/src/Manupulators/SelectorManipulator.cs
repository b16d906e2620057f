/*
 * Selector variant that considers only the first two inputs. With exactly one of them wired, a set
 * Bypass flag tries BypassObject with no attribute check and marks the object removed on success.
 * If it is not bypassed, ReconnectOnly records the other of the two for reconnection. The returned
 * count lets the base class remove the object when neither input is wired.
 */
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{

	public class SelectorManipulator : RemovableObjectManipulator
	{

		public SelectorManipulator( eManipulationModes mode, IContainerElement oContainer, IAppObject oAppObject, IObjectItem oObjItem, ElementExtractionInfo oInfo, ObservableSet<IApplicationElement> oIndirectRemovedObjects, List<ReconnectionInfo> oReconnectionInfo ) : base( mode, oContainer, oAppObject, oObjItem, oInfo, oIndirectRemovedObjects, oReconnectionInfo )
		{
		}

		protected override int ExtractObject()
		{
			ISource oSource = null;
			ITarget oInput = null;
			// Further inputs are ignored, so the object must have at least two inputs.
			int inputCounter = GetConnectionCounter( ref oSource, ref oInput, new IInput[] { m_AppObject.Inputs[0], m_AppObject.Inputs[1] } );

			if( 1 == inputCounter )
			{
				bool bBypassed = false;

				if( ( m_Modes & eManipulationModes.Bypass ) == eManipulationModes.Bypass )
				{
					bBypassed = BypassObject( oSource, oInput );
					if( bBypassed )					// we are here since we have a bypassed element that must be deleted
						m_IndirectRemovedObjects.Add( m_AppObject as IApplicationElement );
				}

				if( !bBypassed && ( m_Modes & eManipulationModes.ReconnectOnly ) == eManipulationModes.ReconnectOnly )
				{
					Reconnect( oSource, oInput, new IInput[] { m_AppObject.Inputs[0], m_AppObject.Inputs[1] } );
				}
			}

			return inputCounter;
		}
	}
}
