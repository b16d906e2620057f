/*
 * Tests two pieces of common infrastructure. The first test builds DBConnections directly over the
 * test's Data folder and also as a singleton, checks that both give the same database file paths
 * and that those files exist, and checks that a missing folder is refused. The second checks that
 * a Resume issued before Suspend is kept, and that a SyncronizedCollection can be enumerated while
 * items are added.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using JALBERIO.Common;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Threading;
using Xunit;

namespace Common.Tests
{
    public class CommonInfrastructureTests
    {
        [Fact]
        public void ConstructedAndSingletonConnectionsResolveTheSameDatabaseFiles()
        {
            // The Data folder is expected beside the test binaries.
            string dataPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");
            DBConnections built = new DBConnections(dataPath);
            // CreateInstance sets the shared instance that GetInstance then returns.
            DBConnections shared = DBConnections.CreateInstance(dataPath);

            Assert.Same(shared, DBConnections.GetInstance());
            Assert.Equal(shared.SNVTFile, built.SNVTFile);
            Assert.Equal(shared.TypeDefaultsFile, built.TypeDefaultsFile);
            Assert.Equal(shared.OemTableFile, built.OemTableFile);
            Assert.Equal(shared.MCTableFile, built.MCTableFile);
            Assert.True(File.Exists(built.SNVTFile));
            Assert.True(File.Exists(built.TypeDefaultsFile));
            Assert.True(File.Exists(built.OemTableFile));
            Assert.True(File.Exists(built.MCTableFile));
            Assert.True(File.Exists(Path.Combine(shared.SnvtPath, "Units.xml")));

            // A folder that does not exist makes the constructor throw
            // FrameworkNotInizializedException.
            Assert.Throws<FrameworkNotInizializedException>(() => new DBConnections(Path.Combine(dataPath, "missing")));
        }

        [Fact]
        public void ResumeBeforeSuspendIsNotLostAndEnumerationSurvivesChanges()
        {
            SuspendRequestor suspender = new SuspendRequestor();
            // Resume comes first, so the Suspend on the worker must return at once; Join times out
            // after five seconds if the resume was lost.
            suspender.Resume();
            Thread worker = new Thread(suspender.Suspend);
            worker.Start();
            Assert.True(worker.Join(5000));

            Watches watches = new Watches();
            watches.Add("a");
            watches.Add("b");
            List<object> seen = new List<object>();
            // The loop sees only the two items present when it began, and the adds inside it do
            // not break enumeration. Two originals plus one add per pass gives a Count of 4.
            foreach (object item in watches)
            {
                seen.Add(item);
                watches.Add("added while enumerating");
            }
            Assert.Equal(new object[] { "a", "b" }, seen);
            Assert.Equal(4, watches.Count);
        }

        /// <summary>
        /// Exposes the protected InnerList so the test can fill the collection.
        /// </summary>
        private class Watches : SyncronizedCollection
        {
            public void Add(object watch) { InnerList.Add(watch); }
        }
    }
}
