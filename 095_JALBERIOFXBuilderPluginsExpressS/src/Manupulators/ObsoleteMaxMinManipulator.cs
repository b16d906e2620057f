/*
 * Same flow as the logic variant over all inputs, except that bypass requires the attribute at the
 * connected input's index to equal 1. If it is not bypassed and ReconnectOnly is set, the other
 * inputs are recorded for reconnection. Every other attribute is then overwritten with the
 * connected input's attribute value, keeping all attributes in step with the one live input.
 */
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{

	public class ObsoleteMaxMinManipulator : RemovableObjectManipulator
	{

		public ObsoleteMaxMinManipulator( eManipulationModes mode, IContainerElement oContainer, IAppObject oAppObject, IObjectItem oObjItem, ElementExtractionInfo oInfo, ObservableSet<IApplicationElement> oIndirectRemovedObjects, List<ReconnectionInfo> oReconnectionInfo ) : base( mode, oContainer, oAppObject, oObjItem, oInfo, oIndirectRemovedObjects, oReconnectionInfo )
		{
		}

		protected override int ExtractObject()
		{
			ISource oSource = null;
			ITarget oInput = null;
			int inputCounter = GetConnectionCounter( ref oSource, ref oInput, m_AppObject.Inputs );

			if( 1 == inputCounter )
			{
				bool bBypassed = false;

				IInput oCasteInput = oInput as IInput;
				// Example: with only input 1 wired and attribute 1 holding 1, a set Bypass flag
				// leads to a bypass attempt.
				if( ( ( m_Modes & eManipulationModes.Bypass ) == eManipulationModes.Bypass ) && m_AppObject.Attributes[oCasteInput.Index].Value.ToSingle() == 1 )
				{
					bBypassed = BypassObject( oSource, oInput );
					if( bBypassed )	// we are here since we have a bypassed element that must be deleted
						m_IndirectRemovedObjects.Add( m_AppObject as IApplicationElement );
				}

				if( !bBypassed && ( m_Modes & eManipulationModes.ReconnectOnly ) == eManipulationModes.ReconnectOnly )
				{
					Reconnect( oSource, oInput, m_AppObject.Inputs );
					for( int i = 0; i < m_AppObject.Attributes.Count; i++ )
					{
						if( i != oCasteInput.Index )
							m_AppObject.Attributes[i].Value = m_AppObject.Attributes[oCasteInput.Index].Value;
					}
				}
			}

			return inputCounter;
		}
	}
}
