/*
 * Builds the NetworkProfiles element of an application from its protocol profiles. A compiling
 * dictionary is created first, for the N2 serializer. If creating it throws, a trace assertion
 * reports the message and serialization continues with a null dictionary. N2, LON and BACnet
 * profiles are each serialized when the network profile supplies one of the expected interface,
 * and their results are appended in that fixed order. When none of the three is present, the
 * method returns null instead of an empty element.
 */
using System;
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Network.LON;
using JALBERIO.FX.Applications.Data.Serializers;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
    public class ApdNetworkProfileSerializer : ApdApplicationPartSerializer
    {

        public override XmlElement SerializePart(XmlDocument destDoc, IApplication oApplication)
        {
            XmlNode oN2El = null;
            XmlNode oLonEl = null;
            XmlNode oBACnetEl = null;
            XmlElement oPartEl = null;

            bool bActive = false;
            ICompilingDictionary oDict = null;
            try
            {
                // The dictionary built here is consumed only by the N2 serializer below.
                oDict = JALBERIO.FX.Common.FactoryRepository.GetFactory<ICompilerFactory>().CreateCompilingDictionary(oApplication, false);
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.Assert(false, "Some error occured creating the \"CompilingDictionary\":\n" + ex.Message);
                oDict = null;
            }

            // Serialize the N2 part
            IN2FXProfile oN2Prof = oApplication.NetworkProfile.GetProtocolProfile(JALBERIO.Common.Network.eProtocolProfiles.N2Open) as IN2FXProfile;
            if (oN2Prof != null)
            {
                // The N2 serializer is tied to the device of the first entry in
                // DeviceApplications.
                ApdN2ProfileSerializer oN2Serializer = new ApdN2ProfileSerializer(oApplication.DeviceApplications[0].Device);
                oN2El = oN2Serializer.Serialize(oN2Prof, oDict);
                bActive = true;
            }

            // Serialize the LON part
            ILONProfile oLonProf = oApplication.NetworkProfile.GetProtocolProfile(JALBERIO.Common.Network.eProtocolProfiles.LON) as ILONProfile;
            if (oLonProf != null)
            {
                ApdLONProfileSerializer oLonSerializer = new ApdLONProfileSerializer();
                oLonEl = oLonSerializer.Serialize(oLonProf);
                bActive = true;
            }

            // Serialize the BACnet part
            IBACnetProfile oBACnetProf = oApplication.NetworkProfile.GetProtocolProfile(JALBERIO.Common.Network.eProtocolProfiles.BACnet) as IBACnetProfile;
            if (oBACnetProf != null)
            {
                ApdBACnetProfileSerializer oBACnetSerializer = new ApdBACnetProfileSerializer();
                oBACnetEl = oBACnetSerializer.Serialize(oBACnetProf);
                bActive = true;
            }

            // bActive means at least one profile was found. A found profile whose serializer
            // returns null still causes the wrapper element to be created.
            if (bActive)
            {
                oPartEl = destDoc.CreateElement("NetworkProfiles");
                if (oN2El != null)
                {
                    XmlUtility.AppendNode(destDoc, oPartEl, oN2El);
                }
                if (oLonEl != null)
                {
                    XmlUtility.AppendNode(destDoc, oPartEl, oLonEl);
                }
                if (oBACnetEl != null)
                {
                    XmlUtility.AppendNode(destDoc, oPartEl, oBACnetEl);
                }
            }
            return oPartEl;
        }
    }
}
