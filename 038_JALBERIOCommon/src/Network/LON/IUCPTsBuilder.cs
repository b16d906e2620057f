using System.Xml;

namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// Builds the user configuration property type definitions as XML.
    /// </summary>
    public interface IUCPTsBuilder
    {
        XmlDocument BuildXmlDoc ();

        // Save a backward compatibility UserCp.tsv
        void SaveBackwardCompatibility(string fileName);
    }

}
