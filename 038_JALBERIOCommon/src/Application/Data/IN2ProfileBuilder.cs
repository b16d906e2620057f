using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Application.Data
{
    /// <summary>
    /// Interface defining a Novell-2-Profile builder
    /// </summary>
    public interface IN2ProfileBuilder : IUnknownBuilder
    {
        /// <summary>
        /// Delivers the result of a particular builder
        /// </summary>
        /// <returns>The built network profile</returns>
        IN2Profile GetResult();

        /// <summary>
        /// Created an empty Novell-2-Profile
        /// </summary>
        void AddN2Profile();
        
        /// <summary>
        ///  Adds a Novell-2 region
        /// </summary>
        /// <param name="N2Region"></param>
        IHandle<IN2Region> AddN2Region(eN2Type N2Region);

        /// <summary>
        /// Adds a point to the Novell-2-Profile
        /// </summary>
        /// <param name="strPointID"></param>
        void AddN2Point(IHandle<IN2Region> oHandleRegion, string strPointID, string strLinkedNetworkItemKey, string strLongName, string strShortName);

        /// <summary>
        /// Adds a custom point
        /// </summary>
        /// <param name="strRecordID"></param>
        void AddCustomPoint(string strRecordID, string strLinkedNetworkItemKey);
    }
}
