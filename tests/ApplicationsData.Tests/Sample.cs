using System.IO;
using JALBERIO.Common;

namespace ApplicationsData.Tests
{
    /// <summary>
    /// The sample application of Data/Samples, with the XML database beside the tests.
    /// </summary>
    internal static class Sample
    {
        internal static string File
        {
            get
            {
                string bin = Path.GetDirectoryName(typeof(Sample).Assembly.Location);
                DBConnections.CreateInstance(Path.Combine(bin, "Data"));
                return Path.Combine(bin, "Data", "Samples", "AHUSample.apd");
            }
        }
    }
}
