/*
 * Writes a LON device interface text file from an ILONProfile. Save first turns the profile into
 * an XML Profile element with Utility.DeConvert and pads its NVs with placeholder outputs through
 * pAddUnunsedNVOs. It then walks that XML with pGetText to build the text lines, writes them as
 * ASCII to the path given at construction, and returns that path. The constructor only stores its
 * arguments, so a missing path is reported when Save runs.
 */
#region Using Directives

using System;
using System.IO;
using System.Text;
using System.Xml;

using JALBERIO.Utilities;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using DataItem = JALBERIO.Common.Network.LON.ILONNetworkNV;

#endregion Using Directives

namespace JALBERIO.FX.Profiles.LON
{
    public class XifBuilder : JALBERIO.Common.Network.LON.IXifBuilder
    {
        #region Member Variables

        /// <summary>
        /// Number of NV records the file is padded up to: a profile with 60 NVs gets 2 unused
        /// entries, and one with 62 or more gets none.
        /// </summary>
        private const int MAX_UNUSED_NVOS = 62;

        JALBERIO.Common.DBConnections m_oDBConns;
        string m_strDeviceName;
        string m_strXifTemplateFile = String.Empty;

        /// <param name="oDBConns"></param>
        /// <param name="strXifTemplateFile"></param>
        /// <param name="strDeviceName"></param>
        public XifBuilder(JALBERIO.Common.DBConnections oDBConns, string strXifTemplateFile, string strDeviceName)
        {
            m_oDBConns = oDBConns;
            m_strXifTemplateFile = strXifTemplateFile;
            m_strDeviceName = strDeviceName;
        }

        #endregion Member Variables

        /// <summary>
        /// Writes the device interface file to the file given to the constructor and returns its
        /// name. The file holds a header (free text up to the first "*" line), the program ID and
        /// device self documentation, then one VAR record per NV in LON index order, padded with
        /// unused outputs up to MAX_UNUSED_NVOS, and one CP record per configuration property:
        /// <code>
        /// VAR name index 0 0 0        CP name index
        /// direction length            length rawvalue
        /// "self documentation"        "self documentation"
        /// snvt * 1                    snvt * 1
        /// </code>
        /// Direction is 1 for an output, 0 for an input.
        /// </summary>
        public string Save(INetworkProfile oNetworkProfile, ILONProfile oLONProfile)
        {
            // Both checks run before any work, so an empty path or a null profile throws
            // LONProfileException and no file is written.
            if (String.IsNullOrEmpty(m_strXifTemplateFile))
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.FilenameEmpty);
            if (oLONProfile == null)
                throw new LONProfileException(LONProfileException.eLONProfileExceptionType.ArgumentNull);

            XmlNode oProfileNode = Utility.DeConvert(oLONProfile, oNetworkProfile);
            // DeConvert omits the NVs element when the profile has no NVs; it is added here so the
            // padding step and the VAR loop below find it.
            if (oProfileNode.SelectSingleNode("NVs") == null)
                XmlUtility.AddNode(oProfileNode.OwnerDocument, (XmlElement)oProfileNode, "NVs");
            pAddUnunsedNVOs(oProfileNode, MAX_UNUSED_NVOS);

            StringBuilder sb = new StringBuilder();
            sb.AppendLine("File: " + Path.GetFileName(m_strXifTemplateFile) + " generated for " + m_strDeviceName);
            // Invariant culture keeps day and month names in English whatever the machine's
            // locale.
            sb.AppendLine("Run on " + DateTime.Now.ToString("ddd MMM dd HH:mm:ss yyyy", System.Globalization.CultureInfo.InvariantCulture));
            sb.AppendLine("User CP file: " + pGetText(oProfileNode, "UserCPFile"));
            sb.AppendLine("File type II version: " + pGetText(oProfileNode, "FileTypeIIVersion"));
            sb.AppendLine("*");

            string strProgramID = pGetText(oProfileNode, "ProgramID");
            StringBuilder sbProgramID = new StringBuilder();
            // Splits the ProgramID text into two-character groups joined by colons, so "ABCDEF"
            // gives "AB:CD:EF"; an odd last character is dropped.
            for (int i = 0; i + 1 < strProgramID.Length; i += 2)
            {
                if (i > 0) sbProgramID.Append(':');
                sbProgramID.Append(strProgramID.Substring(i, 2));
            }
            sb.AppendLine(sbProgramID.ToString());
            sb.AppendLine("\"" + pGetText(oProfileNode, "SDString") + "\"");
            sb.AppendLine("*");

            int nIndex = 0;
            // Records follow the child order of NVs, which is ascending LONIndex followed by the
            // unused padding; nIndex numbers them from 0 by position, not by LONIndex.
            foreach (XmlNode oNV in oProfileNode.SelectSingleNode("NVs").ChildNodes)
            {
                // Parses the Direction text written by DeConvert. Padding entries are "Output", so
                // they get direction 1, and having no SISD they produce an empty quoted line.
                eDirection eDir = (eDirection)Enum.Parse(typeof(eDirection), pGetText(oNV, "Direction"));
                sb.AppendLine("VAR " + oNV.Name + " " + nIndex + " 0 0 0");
                sb.AppendLine((eDir == eDirection.Output ? "1" : "0") + " " + pGetText(oNV, "Length"));
                sb.AppendLine("\"" + pGetText(oNV, "SISD") + "\"");
                sb.AppendLine(pGetText(oNV, "SNVTType") + " * 1");
                nIndex++;
            }

            XmlNode oCPs = oProfileNode.SelectSingleNode("CPs");
            if (oCPs != null)
            {
                // CP records are numbered from 0 again, after their own "*" line, which is written
                // only when the profile has CPs.
                nIndex = 0;
                sb.AppendLine("*");
                foreach (XmlNode oCP in oCPs.ChildNodes)
                {
                    sb.AppendLine("CP " + oCP.Name + " " + nIndex);
                    sb.AppendLine(pGetText(oCP, "Length") + " " + pGetText(oCP, "RawValue"));
                    sb.AppendLine("\"" + pGetText(oCP, "SISD") + "\"");
                    sb.AppendLine(pGetText(oCP, "SNVTType") + " * 1");
                    nIndex++;
                }
            }

            // The ASCII encoding stores any non-ASCII character in names or self documentation as
            // '?'.
            File.WriteAllText(m_strXifTemplateFile, sb.ToString(), Encoding.ASCII);
            return m_strXifTemplateFile;
        }

        /// <returns>The text of the named child, "" when it is missing.</returns>
        private static string pGetText(XmlNode oXmlNode, string strName)
        {
            XmlNode oChild = oXmlNode.SelectSingleNode(strName);
            return oChild == null ? "" : oChild.InnerText;
        }

        /// <returns></returns>
        private XmlNode pAddUnunsedNVOs(XmlNode oXmlNode, int nMaxNVCount)
        {
            XmlDocument xmlDoc = oXmlNode.OwnerDocument;
            XmlNode n2 = oXmlNode.SelectSingleNode("NVs");
            // Padding starts from the current NV count, so nothing is added when the count already
            // reaches nMaxNVCount.
            int iNVOsToAdd = n2.ChildNodes.Count;
            for (int i = iNVOsToAdd; i < nMaxNVCount; i++)
            {
                XmlNode n3 = XmlUtility.AddNode(xmlDoc, n2, "unused");
                XmlNode n4 = XmlUtility.AddNode(xmlDoc, n3, "Direction"); n4.InnerText = "Output";
                n4 = XmlUtility.AddNode(xmlDoc, n3, "SNVTType"); n4.InnerText = "0";
                n4 = XmlUtility.AddNode(xmlDoc, n3, "Length"); n4.InnerText = "1";
            }

            return oXmlNode;
        }

    }
}
