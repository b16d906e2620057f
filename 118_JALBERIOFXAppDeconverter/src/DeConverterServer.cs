using System.IO;
using System.Xml;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Network.LON;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.Types;

namespace JALBERIO.FX.AppDeconverter
{
    /// <summary>
    /// Gives the LON profile of an application file in the format of the files written before
    /// 4.0: the application points and the LON section are read as the application loader reads
    /// them, then written as one old Profile element. A file it cannot write so is reported as the ApdConverter
    /// reports one: an ApdFormatException that says why.
    /// </summary>
    public static class DeConverterServer
    {
        /// <summary>
        /// The old Profile element of the application file.
        /// </summary>
        public static XmlElement DeConvert(string apdFile, string snvtFile)
        {
            if (!File.Exists(apdFile))
                throw new ApdFormatException("The tool cannot convert the file :\nThe file " + apdFile + " does not exist.");
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(apdFile);
            return DeConvert(doc, snvtFile);
        }

        internal static XmlElement DeConvert(XmlDocument doc, string snvtFile)
        {
            XmlElement lonSection = (XmlElement)doc.SelectSingleNode(LONProfileBuilder.XML_LONPROFILE_FULL);
            if (lonSection == null)
                throw new ApdFormatException("The tool cannot convert the file :\nThe application has no LON profile.");
            TypeBuilderEx typeBuilder = TypeBuilderEx.GetInstance(snvtFile);

            NetworkProfile netProfile = new ApdNewNetworkProfileBuilder(typeBuilder).Build((XmlElement)doc.SelectSingleNode(ApdNewNetworkProfileBuilder.XML_APP_PROFILE));
            ILONProfile lonProfile = new LONProfileBuilder(typeBuilder).Build(netProfile, lonSection);

            return Utility.DeConvert(lonProfile, netProfile);
        }
    }
}
