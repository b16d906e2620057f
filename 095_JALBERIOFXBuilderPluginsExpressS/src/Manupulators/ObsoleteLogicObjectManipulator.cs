/*
 * When exactly one input has a source, the object is handled in one of two ways. It can be
 * bypassed: the source is wired straight to the output targets and the object is marked for
 * removal. Otherwise, in reconnect mode, the other inputs are recorded for later reconnection and
 * the connected input's attribute value is copied to every other attribute. The base class
 * Manipulate calls this and uses the returned count for its remove-if-unconnected rule.
 */
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{

	public class ObsoleteLogicObjectManipulator : RemovableObjectManipulator
	{

		public ObsoleteLogicObjectManipulator( eManipulationModes mode, IContainerElement oContainer, IAppObject oAppObject, IObjectItem oObjItem, ElementExtractionInfo oInfo, ObservableSet<IApplicationElement> oIndirectRemovedObjects, List<ReconnectionInfo> oReconnectionInfo ) : base( mode, oContainer, oAppObject, oObjItem, oInfo, oIndirectRemovedObjects, oReconnectionInfo )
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
				// Bypass is tried only when the Bypass flag is set and the attribute at the
				// connected input's index holds 0.
				if( ( ( m_Modes & eManipulationModes.Bypass ) == eManipulationModes.Bypass ) && m_AppObject.Attributes[oCasteInput.Index].Value.ToSingle() == 0 )
				{
					bBypassed = BypassObject( oSource, oInput );
					if( bBypassed )	// we are here since we have a bypassed element that must be deleted
						m_IndirectRemovedObjects.Add( m_AppObject as IApplicationElement );
				}

				if( !bBypassed && ( m_Modes & eManipulationModes.ReconnectOnly ) == eManipulationModes.ReconnectOnly )
				{
					Reconnect( oSource, oInput, m_AppObject.Inputs );
					// Every attribute takes the connected input's attribute value, not only those
					// matching inputs; e.g. with input 2 wired and attribute 2 holding 1,
					// attributes 0, 1 and 3 all become 1.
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
