/*
 * Applies the bypass-or-reconnect rule of RemovableObjectManipulator but looks only at the first
 * two inputs, so wiring on any further input neither counts nor blocks a bypass. With exactly one
 * of those two connected, the object is bypassed when the Bypass flag is set and the attribute at
 * that input's index equals 1. If it is not bypassed and ReconnectOnly is set, the other of the
 * two inputs is recorded for reconnection, and no attributes are changed.
 */
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{

	public class ObsoleteMaxMin8Manipulator : RemovableObjectManipulator
	{

		public ObsoleteMaxMin8Manipulator( eManipulationModes mode, IContainerElement oContainer, IAppObject oAppObject, IObjectItem oObjItem, ElementExtractionInfo oInfo, ObservableSet<IApplicationElement> oIndirectRemovedObjects, List<ReconnectionInfo> oReconnectionInfo ) : base( mode, oContainer, oAppObject, oObjItem, oInfo, oIndirectRemovedObjects, oReconnectionInfo )
		{
		}

		protected override int ExtractObject()
		{
			ISource oSource = null;
			ITarget oInput = null;
			// Only inputs 0 and 1 are counted and later passed to Reconnect, so the object must
			// have at least two inputs.
			List<IInput> aFilter = new List<IInput>();
			aFilter.Add( m_AppObject.Inputs[0] );
			aFilter.Add( m_AppObject.Inputs[1] );
			int inputCounter = _GetSpecialConnectionCounter( ref oSource, ref oInput, aFilter );

			if( 1 == inputCounter )
			{
				bool bBypassed = false;

				IInput oCasteInput = oInput as IInput;
				if( ( ( m_Modes & eManipulationModes.Bypass ) == eManipulationModes.Bypass ) && m_AppObject.Attributes[oCasteInput.Index].Value.ToSingle() == 1 )
				{
					bBypassed =  BypassObject( oSource, oInput );
					if( bBypassed )	// we are here since we have a bypassed element that must be deleted
						m_IndirectRemovedObjects.Add( m_AppObject as IApplicationElement );
				}

				if( !bBypassed && ( m_Modes & eManipulationModes.ReconnectOnly ) == eManipulationModes.ReconnectOnly )
				{
					Reconnect( oSource, oInput, aFilter );
				}
			}

			return inputCounter;
		}

		/// <summary>
		/// Counts the given inputs that have a source and leaves the last connected one in the ref
		/// arguments. With a count of 1 they name the only wired input; with a count of 0 they keep
		/// the values passed in.
		/// </summary>
		protected int _GetSpecialConnectionCounter( ref ISource oSource, ref ITarget oInput, IEnumerable<IInput> filterInputs )
		{
			int inputCounter = 0;
			ITarget oFilteredInput;
			foreach( IInput oFilteredCastedInput in filterInputs )
			{
				oFilteredInput = oFilteredCastedInput as ITarget;
				if( oFilteredInput.Source != null )
				{
					inputCounter++;
					oSource = oFilteredInput.Source;
					oInput = oFilteredInput;
				}
			}

			return inputCounter;
		}
	}
}
