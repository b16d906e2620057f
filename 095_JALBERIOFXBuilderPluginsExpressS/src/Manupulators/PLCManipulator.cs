/*
 * Tidies one PLC interface item of an application object. An unwired input with a non-zero default
 * gets a permanent read-only network item holding that value, reused or created in the
 * application's network profile and wired in through every enclosing macro or device level;
 * otherwise its connection type becomes Internal. An output whose target list is empty also
 * becomes Internal. Wiring climbs the container chain, creating interface points and continuation
 * pairs on the way, and new items are placed below the lowest existing input of their container.
 * Each change adds a message to the extraction info.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.ConfiguarableMethod;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Types;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Drawing;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Drawing;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{
    public class PLCManipulator : ObjectManipulator
    {
        /// <summary>
        /// Application whose network profile receives new constant items and whose first device
        /// application is used to place device-item targets.
        /// </summary>
        private IApplication m_Application;
        private IProfileFactory m_factory;
        private IObjectFactory m_objFactory;
        private ITypeBuilder m_TypeBuilder;

        public PLCManipulator( eManipulationModes mode, IApplication oApplication, IContainerElement oContainer, IAppObject oAppObject, IObjectItem oObjItem, ElementExtractionInfo oInfo )
            : base( mode, oContainer, oAppObject, oObjItem, oInfo )
        {
            // The factories and the type builder are fetched once here and reused for every item
            // this instance creates.
            m_Application = oApplication;
            m_factory = FactoryRepository.GetFactory<IProfileFactory>();
            m_objFactory = FactoryRepository.GetFactory<IObjectFactory>();
            m_TypeBuilder = JALBERIO.Common.Types.TypeBuilder.GetInstance();
        }
        public override void Manipulate()
        {
            IPLCItem oPLCItem = ( m_ObjItem as IPLCItem );
            if( ( m_ObjItem as IApplicationItem ).Direction == eDirection.Input )
            {
                if( ( m_ObjItem as ITarget ).Source == null )
                {
                    // The owning object must implement ICFMPlcExtension, since it supplies the
                    // default value for this input.
                    ICFMPlcExtension plcInfo = (ICFMPlcExtension)m_AppObject;

                    IValue defaultvalue = plcInfo.GetInputDefaultvalue( m_ObjItem as IInput );
                    // A missing or zero default is not turned into a constant; the input falls
                    // through to being marked Internal instead.
                    if( defaultvalue != null && defaultvalue.ToSingle() != 0 )
                    {
                        pAddCPAndConnectInput( defaultvalue );
                        m_info.Messages.Add( "PLC input Connection remapped with a default value CP:" + oPLCItem.Name );
                        // Returning here keeps an input that was just wired to a constant from
                        // also being set to Internal.
                        return;
                    }
                    
                    oPLCItem.ConnectionType = ePLCConnectionType.Internal;
                    m_info.Messages.Add( "PLC input Connection type set to Internal:" + oPLCItem.Name );
                }
                
            }
            else
            {
                ISource oObjSource = ( m_ObjItem as ISource );
                // A null target list is left alone; only an existing, empty list marks the output
                // Internal.
                if( oObjSource.Targets != null && oObjSource.Targets.Count == 0 )
                {
                    oPLCItem.ConnectionType = ePLCConnectionType.Internal;
                    m_info.Messages.Add( "PLC output Connection type set to Internal:" + oPLCItem.Name );
                }
            }
        }
        private void pAddCPAndConnectInput( IValue defaultValue )
        {
            INetworkItem oCP = null;

            // An existing permanent item with an equal value is reused only if it is read-only; a
            // writable match, or no match, leads to a new item.
            oCP = m_Application.NetworkProfile.PermanentItems.Find( item => item.Value.Equals( defaultValue ) );

            if( oCP == null || !oCP.ReadOnly )
            {
                // The name is PLCInput_, the value type's numeric ID and an underscore, followed
                // by the state value for enum values or the value's text otherwise.
                string sName = "PLCInput_" + defaultValue.Type.NumericID + "_";

                IEnumValue enumValue = defaultValue as IEnumValue;
                if(enumValue != null)
                {
                    IState innerState = enumValue.ToState();
                    sName += innerState.Value;
                    var values = new System.Collections.Generic.List<INameValueCouple<int, string>>();
                    values.Add( new NameValueCouple<int, string>( innerState.Name, innerState.Value ) );

                    oCP = m_factory.CreateNetworkItem(eStorageType.Permanent, sName, defaultValue.Type, eDirection.Input);
                    // The enum item's type is overridden with an enum built from just the single
                    // state of the default value.
                    oCP.TypeOverride = m_TypeBuilder.BuildEnumType( values );

                }
                else
                {
                    sName += defaultValue.ToString();
                    oCP = m_factory.CreateNetworkItem( eStorageType.Permanent, sName, defaultValue.Type, eDirection.Input );
                }
                // The key is computed before the item is added to the profile, so the new item
                // does not count toward its own key.
                oCP.Key = pSearchFreeKey( m_Application.NetworkProfile.NetworkItems );
                oCP.Value = defaultValue;
                pSetItemLocation( (IContainerElement)m_Application, (ICanvasElement)oCP );
                // Marking it read-only lets the lookup above reuse it for later inputs with the
                // same default value.
                oCP.ReadOnly = true;
                m_Application.NetworkProfile.AddItem( oCP );
            }

            pConnectFromInputToCP( oCP );
        }

        /// <summary>
        /// Returns P followed by one more than the largest number found after the first character
        /// of each key, with 1 as the floor. For example, keys P3 and P10 give P11, and an empty
        /// list gives P2. Every key must have an integer after its first character.
        /// </summary>
        private string pSearchFreeKey( IReadOnlyList<INetworkItem> oNetworkItems )
        {
            int iCounter = 1;
            string sBaseCpName = "P";

            int iTmp;
            foreach( INetworkItem item in oNetworkItems )
            {
                iTmp = int.Parse( item.Key.Substring(1) );
                if( iTmp > iCounter ) 
                    iCounter = iTmp;
            }

            iCounter++;

            return sBaseCpName + iCounter;
        }

        /// <summary>
        /// Places the item at X 50, 25 units below the lowest input of the container, or at Y 25
        /// when no input has a positive Y.
        /// </summary>
        private void pSetItemLocation( IContainerElement oContainerElement, ICanvasElement oItem )
        {
            int iMaxY = pGetMaxY( oContainerElement );
            oItem.Location = new GraphicPoint( 50, iMaxY + 25 );
        }

        private void pConnectFromInputToCP( INetworkItem oCP )
        {
            pConnectSameLevel( oCP, m_Container, m_ObjItem as ITarget );
        }

        /// <summary>
        /// Wires the target to the constant at this container level, then climbs. If one of the
        /// container's inputs is the constant or ends at it, the target is connected to the first
        /// such input, with a continuation unless the container is the application. Otherwise a
        /// macro object gets a new macro input and a device application a new device item, each
        /// keyed container key plus \RIN\ plus the name. The new point is placed, connected to the
        /// target, and the method recurses on the parent container with that point as target. Any
        /// other container with no matching input gets no connection.
        /// </summary>
        private void pConnectSameLevel( INetworkItem oCP, IContainerElement oContainer, ITarget oTarget )
        {
            bool bInputConnected = false;
            ISource oInput;
            foreach( IApplicationItem item in oContainer.Inputs )
            {
                oInput = item as ISource;
                if( oInput.ApplicationProfileTerminalItem == oCP || oInput == oCP )
                {
                    bInputConnected = true;
                    pConnect( oContainer, oInput, oTarget, !(oContainer is IApplication) );
                    break;
                }
            }

            if( !bInputConnected )
            {
                if( oContainer is IAppObject )
                {
                    string sKey = oContainer.Key + "\\RIN\\" + oCP.Name;
                    IObjectItem oMacroInput = m_objFactory.CreateMacroInput( sKey, oCP.Name, oCP.Type );
                    pSetItemLocation( oContainer, oMacroInput as ICanvasElement );
                    oContainer.AddInterfacePoint( oMacroInput );
                    pConnect( oContainer, oMacroInput as ISource, oTarget, true );
                    pConnectSameLevel( oCP, oContainer.Container, oMacroInput as ITarget );
                }
                else if( oContainer is IDeviceApplication )
                {
                    IDeviceItem oDevItem = m_factory.CreateDeviceItem( eStorageType.Permanent, oCP.Name, oCP.Type, eDirection.Input );
                    pSetItemLocation( oContainer, oDevItem as ICanvasElement );
                    // The position index is set before the item is added, so it is not compared
                    // with itself.
                    pSetItemPositionIndex( oContainer, oDevItem );
                    oDevItem.Key = oContainer.Key + "\\RIN\\" + oDevItem.Name;
                    oContainer.AddInterfacePoint( oDevItem );
                    pConnect( oContainer, oDevItem as ISource, oTarget, true );
                    pConnectSameLevel( oCP, oContainer.Container, oDevItem as ITarget );
                }
            }
        }

        /// <summary>
        /// Gives the new device item one more than the largest position index among the container's
        /// inputs, e.g. 1 when none exceeds 0. All of the container's inputs are read as device
        /// items.
        /// </summary>
        private void pSetItemPositionIndex( IContainerElement oContainer, IDeviceItem oDevItem )
        {
            short counter = 0;
            foreach( IDeviceItem oInput in oContainer.Inputs )
            {
                if( oInput.PositionIndex > counter ) counter = oInput.PositionIndex;
            }
            counter++;
            oDevItem.PositionIndex = counter;
        }

        /// <summary>
        /// Links source and target in both directions. When asked, it also adds a continuation
        /// named after the source, with its master 100 units right of the source and its single
        /// slave 100 units left of the target's computed location, and registers it with the
        /// container.
        /// </summary>
        private void pConnect( IContainerElement oContainer, ISource oSource, ITarget oTarget, bool bAddContinuation )
        {
            oSource.Targets.Add( oTarget );
            oTarget.Source = oSource;

            if( bAddContinuation )
            {
                GraphicPoint eSlotLocation = ( oSource as ICanvasElement ).Location;
                GraphicPoint eTargetLocation = pGetTargetLocation( oTarget );

                string sName = ( oSource as IApplicationItem ).Name;
                IContinuation oCont = new JALBERIO.FX.Common.Drawing.Continuation( sName, sName );
                IContinuationSlave oContSlave = oCont.CreateContinuationSlave();
                oCont.AddContinuationSlave( oContSlave );
                oCont.Master.Source = oSource;
                oContSlave.Targets.Add( oTarget );

                ICanvasElement oElement = oCont.Master;
                oElement.Location = new GraphicPoint( eSlotLocation.X + 100, eSlotLocation.Y );

                oElement = oCont.Slaves[0];
                oElement.Location = new GraphicPoint( eTargetLocation.X - 100, eTargetLocation.Y );
                oContainer.Continuations.Add( oCont );
            }
        }

        /// <summary>
        /// Object items use their owning object's location shifted down 50 per input index, so
        /// index 3 gives +150. Device items use the first device application's location shifted by
        /// 50 per position index, and anything else uses its own location. Returns null when no
        /// canvas element is found.
        /// </summary>
        private GraphicPoint pGetTargetLocation( ITarget oTarget )
        {
            GraphicPoint eLocation = null;
            int iOffSet = 0;
            ICanvasElement oElement = null;

            IObjectItem oObjItem = oTarget as IObjectItem;
            if( oObjItem != null )
            {
                oElement = oObjItem.ContainerObject as ICanvasElement;
                iOffSet = oObjItem.Index * 50;
            }
            else
            {
                IDeviceItem oDevItem = oTarget as IDeviceItem;
                if( oDevItem != null )
                {
                    oElement = m_Application.DeviceApplications[0] as ICanvasElement;
                    iOffSet = oDevItem.PositionIndex * 50;
                }
                else
                {
                    oElement = oTarget as ICanvasElement;
                    iOffSet = 0;
                }
            }

            if( oElement != null ) eLocation = new GraphicPoint( oElement.Location.X, oElement.Location.Y + iOffSet );

            return eLocation;
        }

        /// <summary>
        /// Returns the largest Y among the container's inputs, or 0 when there are none or none has
        /// a positive Y.
        /// </summary>
        private int pGetMaxY( IContainerElement oContainer )
        {
            int iMaxY = 0;
            ICanvasElement oICanvasElement;
            foreach( IApplicationItem item in oContainer.Inputs )
            {
                oICanvasElement = item as ICanvasElement;
                if( oICanvasElement.Location.Y > iMaxY ) iMaxY = oICanvasElement.Location.Y;
            }

            return iMaxY;
        }
    }
}
