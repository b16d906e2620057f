using System;
using System.IO;
using JALBERIO.Common;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Types;

// The program fills 050's FactoryRepository from one thread; the test classes run one after the other as well.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace ProfilesLonN2.Tests
{
    /// <summary>
    /// The XML database beside the tests and the network profile of the sample FX15 application.
    /// </summary>
    internal static class Sample
    {
        internal static readonly string Data = Path.Combine(Path.GetDirectoryName(typeof(Sample).Assembly.Location), "Data");

        internal static TypeBuilderEx Types()
        {
            DBConnections.CreateInstance(Data);
            return TypeBuilderEx.GetInstance(Path.Combine(Data, "Types", "SNVTs.xml"));
        }

        internal static NetworkProfile NetworkProfile()
        {
            return new ApdNewNetworkProfileBuilder(Types()).Build(Path.Combine(Data, "Samples", "AHUSample.apd"));
        }

        internal static string TempFile(string extension)
        {
            return Path.Combine(Path.GetTempPath(), "fx15_" + Guid.NewGuid().ToString("N") + extension);
        }
    }
}
