/*
 * Factory-attributed interface creating LON building blocks: configuration, profiles through three
 * constructors, network items, functional blocks, CPs, NVs, program IDs, and the helper,
 * validator, UCPT builder and XIF builder. The helper, validator and UCPT builder each take an
 * ILONProfile, so a profile must be created before them.
 */
using JALBERIO.Utilities.Attributes;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;

namespace JALBERIO.Common.Network.LON
{
    [FactoryAttribute]
    public interface ILONFactory
    {
        ILONConfig CreateLonConfig ();
        /// <summary>
        /// Takes the plugin mode explicitly, unlike the FixedMap and FastMap variants, which take
        /// an eMeasureSystem instead.
        /// </summary>
        ILONProfile CreateLONProfile (string strMasterDeviceID, string strProgramID, string strSelfDoc, eLONPluginMode pluginMode, string strUserCPFile, string strLocation);

        ILONProfile CreateLONProfileFixedMap (string strMasterDeviceID, string fileName, eMeasureSystem measureSystem);
        /// <summary>
        /// The FastMap variant also takes an existing INetworkProfile.
        /// </summary>
        ILONProfile CreateLONProfileFastMap(string mainDevice, eMeasureSystem measureSystem, INetworkProfile netProfile);

        /// <summary>
        /// The bool arguments are positional, so swapping bIsSystem and bIsPermanent still compiles
        /// and silently inverts both flags.
        /// </summary>
        ILONNetworkItem CreateLONNetworkItem (string strName, int nLONIndex, string strSelfDoc, ILONFunctionalBlock oFunctionalBlock, bool bIsSystem, bool bIsPermanent, eDirection Direction, IType oType, string strRawValue, INetworkItem oLinkedNetworkItem);
        
        ILONFunctionalBlock CreateFunctionalBlock (long nKey, string strName);

        ILONProfileHelper CreateLONProfileHelper (ILONProfile lonProfile, eMeasureSystem measureSystem);

        ILONTuningCP CreateLONTuningCP (IType type, int resourcesIndex);

        /// <summary>
        /// Second overload builds a tuning CP from an existing ILONNetworkCP rather than from a
        /// type and resources index.
        /// </summary>
        ILONTuningCP CreateLONTuningCP (ILONNetworkCP oLonCP);

        ILONNetworkNV CreateLONNetworkNV(eDirection direct, IType type);

        ILONNetworkCP CreateLONNetworkCP(eLONApplicability eLonApp, eLONScopeCP eLonScCP, IType type);

        IUCPTsBuilder CreateUCPTsBuilder (ILONProfile oLONProfile, eMeasureSystem MeasureSystem);

        ILONProgramID CreateProgramID();

        ILONProfileValidator CreateProfileValidator(ILONProfile oLONProfile);

        IXifBuilder CreateXifBuilder (DBConnections oDBConns, string strXifTemplateFile, string strDeviceName);
    }

}
