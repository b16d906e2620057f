using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Profiles.N2
{
    /// <summary>
    /// Represents the N2Open sunchronizer
    /// </summary>
    internal class N2OpenSynchronizer : IProtocolSynchronizer<IApplication>
    {
        public void Synchronize(ISynchronizableProtocolProfile<IApplication> protocol, IApplication oApp)
        {
            IKeyRetriever retriever = new KeyRetriever();
            retriever.LoadNetworkProfile(oApp.NetworkProfile);
            // A plain N2 profile has regions only; the custom points are those of an N2FX profile.
            IN2Profile profile = protocol as IN2Profile;
            IN2FXProfile fxProfile = protocol as IN2FXProfile;

            IList<IN2Point> notSupportedPoints = new List<IN2Point>();
            IList<ICustomPoint> notSupportedCustomPoints = new List<ICustomPoint>();

            // Only the device of the first device application is used for every update.
            var device = oApp.DeviceApplications[0].Device;
            foreach (IN2Point point in profile.AllN2Points)
            {
                // update the item, if no longer supported then add it to a list
                // for later removal
                if (!point.UpdateItem(retriever, device))
                    notSupportedPoints.Add(point);
            }

            if (fxProfile != null)
                foreach (ICustomPoint item in fxProfile.CustomPoints)
                {
                    if (!item.UpdateItem(retriever, device))
                        notSupportedCustomPoints.Add(item);
                }

            // remove points that are no longer supported
            foreach (IN2Point point in notSupportedPoints)
            {
                point.Region.RemovePoint(point);
            }

            foreach (ICustomPoint item in notSupportedCustomPoints)
            {
                fxProfile.CustomPoints.Remove(item);
            }
        }
    }
}
