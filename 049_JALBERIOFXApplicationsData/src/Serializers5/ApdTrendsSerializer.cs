/*
 * Serializes a device application's trends by handing its trend container to the same-named trends
 * serializer in the Serializers namespace. When Trends is null or empty, it returns null instead.
 */
using System.Xml;
using JALBERIO.Common.Application;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
    public class ApdTrendsSerializer : ApdDeviceApplicationPartSerializer
    {
        public override XmlElement SerializePart(XmlDocument destDoc, IDeviceApplication oDevApplication)
        {
            XmlElement oEl = null;
            if (oDevApplication.TrendContainer.Trends != null && oDevApplication.TrendContainer.Trends.Count > 0)
            {

                JALBERIO.FX.Applications.Data.Serializers.ApdTrendsSerializer oSer = new JALBERIO.FX.Applications.Data.Serializers.ApdTrendsSerializer();
                oEl = oSer.Serialize(destDoc, oDevApplication.TrendContainer);
            }
            return oEl;
        }
    }
}
