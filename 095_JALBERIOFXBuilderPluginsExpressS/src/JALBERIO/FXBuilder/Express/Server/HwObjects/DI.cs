/*
 * Wraps a digital-input hardware object for channel deployment. It keeps only digital input
 * channels as candidates. It lowers its deploy weight by 1000 when the wrapped object's SwID,
 * upper-cased, equals O_INPCNTR_ID. It is always built with mapped channel index 0 and object type
 * DI.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.Common.Macro;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Items;

namespace JALBERIO.FXBuilder.Express.Server.HwObjects
{
    public class DI : BaseHwObj
    {
        public override void SetDeployWeight(int value)
        {
            // For example, a value of 3 reaches the base as 3 for an ordinary input but as -997
            // for the fixed-channel input.
            int iWeight = 0;
            if (this.HasFixedChannel)
            {
                iWeight = 1000; //1000 to force the deployer to re-assign all the other objects before its own
            }
            base.SetDeployWeight(value - iWeight);
        }

       
        // The Input Monitor HW is defined in Definitions_LON.xml SW 5.1 by o_inpcntr_id SWObject that has its own fixed channel
        public bool HasFixedChannel
        {
            get
            {
                return (m_wrappedObject as IAppObject).SwID.ToUpper() == "O_INPCNTR_ID";
            }
        }

        static Predicate<IChannel> s_GetValidChannels = (ch) => (ch.ChannelDirection == eChannelDirection.Input && ch.ChannelType == eChannelType.Digital);

        protected override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> pGetValidChannels(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> channels)
        {
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oChannels = null;
            // A null list yields null rather than an empty list; otherwise only channels that are
            // both Input and Digital are kept.
            if (channels != null)
            {
                oChannels = channels.FindAll(s_GetValidChannels);
            }
            return oChannels;
        }

        public DI(ChannelsDeployer oChDeployer, eObjectLocalization oLocalization, string sDevice, IHwObject oWrappedObject)
            : base(oChDeployer, oLocalization, sDevice, oWrappedObject, 0, eObjectType.DI)
        {   
        }







    }
}
