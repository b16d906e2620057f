/*
 * Base manipulator for objects that can be dropped from their container when their inputs make
 * them redundant. Manipulate acts only on input items: it asks the overridable ExtractObject how
 * many inputs are wired and marks the object for removal when none are and RemoveIfNotConnected is
 * set. Subclasses choose between BypassObject, which moves the output targets onto the single
 * input source, and Reconnect, which records the remaining inputs. Both the removed-objects set
 * and the reconnection list are supplied by the caller and shared with it.
 */
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.FX.Common;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{

	public class RemovableObjectManipulator : ObjectManipulator
	{
		/// <summary>
		/// Objects added here are only marked; this class does not take them out of the container.
		/// </summary>
		protected ObservableSet<IApplicationElement> m_IndirectRemovedObjects;
		private List<ReconnectionInfo> m_ReconnectionInfo;

		public RemovableObjectManipulator( eManipulationModes mode, IContainerElement oContainer, IAppObject oAppObject, IObjectItem oObjItem, ElementExtractionInfo oInfo, ObservableSet<IApplicationElement> oIndirectRemovedObjects, List<ReconnectionInfo> oReconnectionInfo ) : base( mode, oContainer, oAppObject, oObjItem, oInfo )
		{
			m_IndirectRemovedObjects = oIndirectRemovedObjects;
			m_ReconnectionInfo = oReconnectionInfo;
		}


		public override void Manipulate()
		{
			if( ( m_ObjItem as IApplicationItem ).Direction == eDirection.Input )
			{
				int inputConnectionCounter = ExtractObject();
				if( inputConnectionCounter == 0 && ( m_Modes & eManipulationModes.RemoveIfNotConnected ) == eManipulationModes.RemoveIfNotConnected )
				{
					m_IndirectRemovedObjects.Add( m_AppObject as IApplicationElement );
				}
			}
		}


		protected virtual int ExtractObject()
		{
			ISource oSource = null;
			ITarget oInput = null;
			int inputCounter = GetConnectionCounter( ref oSource, ref oInput, m_AppObject.Inputs );

			// Default rule: with exactly one wired input, try the bypass with no mode or attribute
			// check and mark the object removed when it succeeds.
			if( 1 == inputCounter && BypassObject( oSource, oInput ) )
			{
				m_IndirectRemovedObjects.Add( m_AppObject as IApplicationElement );
			}

			return inputCounter;
		}


		/// <summary>
		/// Uses only the first output. Bypass is refused when any of its targets is an output of
		/// the container itself. It is also refused when the input source's type is not in the
		/// compatibility list computed over the output targets, though a null list accepts any
		/// type. On success it returns true and leaves the object with no input or output links.
		/// </summary>
		protected bool BypassObject( ISource oSource, ITarget oInput )
		{
			bool bStatus = false;

			ISource oOutput = m_AppObject.Outputs[0] as ISource;
			bool bExportedOutput = false;
			foreach( ITarget oTarget in oOutput.Targets )
				if( ( m_Container as IApplicationElement ).Outputs.Contains( oTarget as IApplicationItem ) )
				{
					bExportedOutput = true;
					break;
				}

			if( !bExportedOutput )
			{
				IType oInputType = ( oSource as IApplicationItem ).Type;
				ITypeInfoList oCalculatedTypeList = oOutput.Targets.GetCalculatedCompatibilityList();
				if( oCalculatedTypeList == null || oCalculatedTypeList.ContainsType( oInputType.ID ) )
				{
					// Remove the Continuation objects
					ContinuationRemover oCont = null;
					// Continuations are removed while the original source and target pairs still
					// exist, before any link is changed.
					foreach( ITarget oTarget in oOutput.Targets )
					{
						oCont = new ContinuationRemover( m_Container, oOutput, oTarget, m_info );
						oCont.Remove();
					}
					oCont = new ContinuationRemover( m_Container, oSource, oInput, m_info );
					oCont.Remove();

					// Add output connections to the input source
					foreach( ITarget oTarget in oOutput.Targets )
					{
						oSource.Targets.Add( oTarget );
						oTarget.Source = oSource;

						m_info.Messages.Add( "Bypassed Input " + ApplicationDistiller.GetItemDescription( oSource as IApplicationItem ) + " to Output " + ApplicationDistiller.GetItemDescription( oTarget as IApplicationItem ) );
					}
					// Only the connected input is detached from the source; the output's target
					// list is emptied after its targets have been moved over.
					oSource.Targets.Remove( oInput );
					oInput.Source = null;

					// remove Output connections
					oOutput.Targets.Clear();

					bStatus = true;
				}
			}

			return bStatus;
		}


		/// <summary>
		/// Records a mapping from the source to every given input except the connected one, without
		/// wiring anything. Each call appends a new entry to the shared list, even for a source
		/// that is already listed.
		/// </summary>
		protected void Reconnect( ISource oSource, ITarget oInput, IEnumerable<IInput> aInputs )
		{
			ReconnectionInfo oReconnectionMapping = new ReconnectionInfo( oSource );
			m_ReconnectionInfo.Add( oReconnectionMapping );
			ITarget oFilteredInput;
			foreach( IInput oFilteredCastedInput in aInputs )
			{
				oFilteredInput = oFilteredCastedInput as ITarget;
				if( oInput != oFilteredInput )
				{
					oReconnectionMapping.Targets.Add( oFilteredInput );
				}
			}


		}


		/// <summary>
		/// Counts the inputs that have a source. The ref arguments end up holding the last
		/// connected input and its source, so a count of 1 identifies the only one.
		/// </summary>
		protected int GetConnectionCounter( ref ISource oSource, ref ITarget oInput, IEnumerable<IInput> filterInputs )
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
