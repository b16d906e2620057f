using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Profiles.N2
{
    /// <summary>
    /// Class factory implementation for n2 protocol profile
    /// </summary>
    public class N2Factory : IN2Factory
    {
        /// <summary>
        /// Creates a concrete instance for IN2Configuration
        /// </summary>
        public IN2Configuration CreateN2Configuration()
        {
            // Delegates to XmlConfigurationN2Profile.GetInstance instead of constructing a new
            // configuration object.
            return XmlConfigurationN2Profile.GetInstance();
        }

        /// <summary>
        /// Creates a concrete instance for IN2Point from a networkItem object
        /// </summary>
        public IN2Point CreateN2Point(INetworkItem oNetworkItem) // punto virtuale del device
        {
            return new N2Point(oNetworkItem);
        }

        
        /// <summary>
        /// Create a new IN2Point Instance from a INetworkItem 
        /// </summary>
        public IN2Point CreateN2Point(IN2Region linkedRegion, string lName, string sName, ushort numObj, INetworkItem oNetworkItem) // punto virtuale del device
        {
            // Only the point's properties are set here. This method never calls
            // linkedRegion.AddPoint, so the point is not stored in the region's dictionary.
            N2Point oN2Point = new N2Point(oNetworkItem);
            oN2Point.Region = linkedRegion;
            oN2Point.LongName = lName;
            oN2Point.ShortName = sName;
            oN2Point.ObjectNumber = numObj;

            return oN2Point;
        }

        /// <summary>
        /// Create a new ICustomPoint Instance from a INetworkItem 
        /// </summary>
        public ICustomPoint CreateCustomPoint(INetworkItem item)
        {
            return new CustomPoint(item);
        }

        /// <summary>
        /// Create a IN2 Region interface instance with the give type
        /// </summary>
        /// <param name="type"></param>
        public IN2Region CreateN2Region(eN2Type type)
        {
            // The new region starts with no points. Its RegionCapabilities stays null until
            // InitializeRegionCapabilities is called.
            return new N2Region(type);
        }

        /// <summary>
        /// Create a IN2Profile Instance
        /// </summary>
        public IN2Profile CreateN2Profile()
        {
            return new N2Profile();
        }

        /// <summary>
        /// Create a IN2FX (Microgateway) Profile Instance
        /// </summary>
        public IN2FXProfile CreateN2FxProfile()
        {
            // This is the derived profile that also tracks custom points. CreateN2Profile returns
            // one with regions only.
            return new N2FXProfile();
        }

        /// <summary>
        /// Create a IN2PRNParser Instance
        /// </summary>
        public IPRNParser CreatePRNParser(string strPRNFile)
        {
            return new PRNParser(strPRNFile);
        }

        /// <summary>
        /// Create a IN2PRNBuilder Instance
        /// </summary>
        public IPRNBuilder CreatePRNBuilder(IN2Profile oN2Profile)
        {
            return new PRNBuilder(oN2Profile);
        }
    }
}
