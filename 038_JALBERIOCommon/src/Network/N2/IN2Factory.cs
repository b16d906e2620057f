/*
 * Factory-attributed interface creating N2 objects: configuration, points, custom points, regions,
 * plain and FX profiles, and a PRN parser and builder. The builder takes an existing IN2Profile
 * while the parser takes a PRN file string, so a profile must exist before it can be written out;
 * the two-form CreateN2Point lets the region, names and object number be given directly.
 */
using JALBERIO.Utilities.Attributes;

using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;


namespace JALBERIO.Common.Network.N2
{
    [FactoryAttribute]
    public interface IN2Factory
    {
        IN2Configuration CreateN2Configuration();

        IN2Point CreateN2Point(INetworkItem oNetworkItem);

        IN2Point CreateN2Point(IN2Region linkedRegion, string lName, string sName, ushort numObj, INetworkItem oNetworkItem);

        ICustomPoint CreateCustomPoint(INetworkItem item);

        IN2Region CreateN2Region(eN2Type type);

        IN2Profile CreateN2Profile();

        IN2FXProfile CreateN2FxProfile();

        IPRNParser CreatePRNParser(string strPRNFile);

        IPRNBuilder CreatePRNBuilder(IN2Profile oN2Profile);
    }
}
