/*
 * Builds a DeviceProfile for one device by looking up, in an ItemsDictionary that has already
 * created every item, the items behind the device macro's inputs and outputs. The macro is the
 * first app object of the device configuration. Inputs are handled first, then outputs. Each item
 * is found by its extended key and added to the profile. Connected items are wired to their linked
 * item by key: the source's Targets list gets the target, and the target's Source is set.
 */
using System;
using JalberioDBFaces;
using JALBERIO.FX.Types;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Objects;
using JALBERIO.FX.Devices;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Interop.Builders
{
    using IInput = JalberioDBFaces.IInput;
    using IOutput = JalberioDBFaces.IOutput;
    using ISource = JALBERIO.Common.Items.ISource;
    using ITarget = JALBERIO.Common.Items.ITarget;
    using BaseItem = JALBERIO.FX.Common.BaseItem;

    public class DevProfileBuilder
    {
        public static DeviceProfile Build(IDevice oDevice, ItemsDictionary oItemsDictionary)
        {
            //stringovi 
            String strName = null;
            String strLinkedItemKey = null;

            //objekti(nisu stringovi, enumi ili intovi)
            DeviceNV oNV = null;
            DeviceCP oCP = null;
            DeviceItem oDeviceItem = null;
            IMacro oMacro = null;
            IMacroItem oMacroItem = null;
            DeviceProfile oDevProfile = new DeviceProfile();

            IConfigurationClass oVbConfiguration = (IConfigurationClass)oDevice.Configuration;
            // Only the first app object is taken as the macro; the loop breaks right after the
            // cast.
            foreach (IAppObject oVbAppObject in oDevice.Configuration.AppObjects)
            {
                oMacro = (IMacro)oVbAppObject;
                break;
            }

        //inputs
            foreach (IMacroInput oVbMacroInput in oMacro.MacroInputs)
            {
                oMacroItem = (IMacroItem)oVbMacroInput;
                IInput oInput = (IInput)oVbMacroInput;

                if(oVbMacroInput.IsExplicitCP)
                {
                    // Explicit CP inputs are added as they are, with no link handling.
                    oCP = (DeviceCP)oItemsDictionary.GetItem(oInput.ExtendedKey);
                    oDevProfile.AddItem(oCP);
                }
                else
                {
                    
                    // Non-explicit inputs were stored either as DeviceNV or, when linked to a
                    // NetworkCP, as DeviceCP, so the runtime type decides which cast and AddItem
                    // call applies.
                    oDeviceItem = (DeviceItem)oItemsDictionary.GetItem(oInput.ExtendedKey);
                    if(oDeviceItem is DeviceNV)
                    {
                        oNV = (DeviceNV)oDeviceItem;
                        oDevProfile.AddItem(oNV);
                    }
                    else
                    {
                        oCP = (DeviceCP)oDeviceItem;
                        oDevProfile.AddItem(oCP);
                    }
                    if(oInput.IsConnected)
                    {
                        if(oVbMacroInput.LinkedSource != null)
                        {
                            strLinkedItemKey = oVbMacroInput.LinkedSource.GlobalKey;
                            ISource oSource = (ISource)oItemsDictionary.GetItem(strLinkedItemKey);
                            // The link is kept in both directions: the device item joins the
                            // source's Targets list, then its Source is set below. A source of any
                            // other type gets no Targets entry but still becomes the Source.
                            if(oSource is DeviceItem)
                            {
                                ((DeviceItem)oSource).Targets.Add((ITarget)oDeviceItem);
                            }
                            else if(oSource is NetworkNV)
                            {
                                ((NetworkNV)oSource).Targets.Add((ITarget)oDeviceItem);
                            }
                            else if (oSource is NetworkCP)
                            {
                                ((NetworkCP)oSource).Targets.Add((ITarget)oDeviceItem);
                            }
                            
                            // GetItem is called again with the same key, so this returns the same
                            // object as oSource.
                            oDeviceItem.Source = (ISource)oItemsDictionary.GetItem(strLinkedItemKey);
                        }
                    }
                }

            }
        //outputs
            foreach (IMacroOutput oVbMacroOutput in oMacro.MacroOutputs)
            {
                bool bConnectedToInput = false;
                oMacroItem = (IMacroItem)oVbMacroOutput;
                IOutput oOutput = (IOutput)oVbMacroOutput;
                // The dictionary stores every macro output as a DeviceNV, so this cast holds for
                // outputs.
                oNV = (DeviceNV)oItemsDictionary.GetItem(oOutput.ExtendedKey);
                if (oOutput.IsConnected)
                {
                    if(oVbMacroOutput.LinkedTarget != null)
                    {
                        strLinkedItemKey = oVbMacroOutput.LinkedTarget.GlobalKey;
                        // The target can be any dictionary item; the NV is reached through
                        // DeviceItem to add the target, and the target's Source points back to the
                        // NV.
                        BaseItem oTarget = (BaseItem)oItemsDictionary.GetItem(strLinkedItemKey);
                        ((DeviceItem)oNV).Targets.Add((ITarget)oTarget);
                        ((ITarget)oTarget).Source = (ISource)oNV;
                    }
                }
                // An internal link only marks the output as used; the linked item name is read but
                // not kept.
                if (oVbMacroOutput.InternalLink != null)//internallink
                {
                    strName = oVbMacroOutput.InternalLink.InternalLinkedItem;
                    //nothing i want to record at the moment
                    bConnectedToInput = true;
                }
                // An output that is neither connected nor internally linked is left out of the
                // profile, unlike inputs, which are all added.
                if (oOutput.IsConnected || bConnectedToInput)
                    oDevProfile.AddItem(oNV);
            }
            return oDevProfile;
        }
    }
}
