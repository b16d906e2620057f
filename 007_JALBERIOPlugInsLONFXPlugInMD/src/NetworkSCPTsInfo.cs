using System.Collections.Generic;
using System.IO;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    /// <summary>
    /// The CP files of the profile: the value file (SCPT1, each CP's raw value in CP order) and the template
    /// file (SCPT2, "1.0" then one record per CP: applicability, selector, scope with the 0x80 flag, type
    /// index, size, 1).
    /// </summary>
    public class NetworkSCPTsInfo
    {
        private const string STR_CUSTOM_TAIL = ";*;*";

        private byte[] m_Values;
        private List<string> m_Templates = new List<string>();

        public NetworkSCPTsInfo(IEnumerable<INetworkItem> cps)
        {
            MemoryStream values = new MemoryStream();
            foreach (INetworkItem cp in cps)
            {
                long start = values.Length;
                ((ITypeEx)cp.Type).Serialize(values, cp.Value, eSerializedFormat.Default, true); // LON order: most significant byte first
                m_Templates.Add(string.Format("{0},,{1}\x80,{2},{3},1", (int)eLONApplicability.Device, (int)eLONScopeCP.Standard,
                    cp.Type.ID.Replace("SNVT_", ""), values.Length - start));
            }
            m_Values = values.ToArray();
        }

        public byte[] getStringArraySCPT_new()
        {
            return (byte[])m_Values.Clone();
        }

        /// <summary>
        /// The value file as ASCII hex, two digits a byte.
        /// </summary>
        public string getStringArraySCPT_new2()
        {
            return BaseConverter.ByteToHex(m_Values);
        }

        public byte[] getStringArraySCPT2()
        {
            return pBuildTemplateFile(null);
        }

        /// <summary>
        /// The template file as the N2 helper takes it: the custom tail, then the application's length.
        /// </summary>
        public byte[] getStringArraySCPT2_nl(int applicationLength)
        {
            return pBuildTemplateFile(STR_CUSTOM_TAIL + ";" + applicationLength);
        }

        private byte[] pBuildTemplateFile(string tail)
        {
            JALBERIO.Network.LON.SCPT2File file = new JALBERIO.Network.LON.SCPT2File();
            foreach (string record in m_Templates)
                file.addString(";" + record);
            if (tail != null)
                file.addString(tail);
            return file.dataBytes;
        }
    }
}
