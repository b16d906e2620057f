using System.IO;
using JALBERIO.Common;

namespace Displays.Tests
{
    /// <summary>
    /// The sample application with a display (Data/Samples), with the XML database beside the tests.
    /// </summary>
    internal static class Sample
    {
        internal static string File
        {
            get
            {
                string bin = Path.GetDirectoryName(typeof(Sample).Assembly.Location);
                DBConnections.CreateInstance(Path.Combine(bin, "Data"));
                return Path.Combine(bin, "Data", "Samples", "DisplaySample.apd");
            }
        }
    }
}
