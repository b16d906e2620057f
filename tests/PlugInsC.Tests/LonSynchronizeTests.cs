using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using JALBERIO.FX.Interop.LON;
using JALBERIO.FX.UI.LON;
using Xunit;

namespace PlugInsC.Tests
{
    public class LonSynchronizeTests
    {
        /// <summary>
        /// Synchronize (FxBuilderHost's lon verb): the FX15 is supported, the generic platform device is not; a
        /// fast-mapped profile closed with OK, handed back unchanged with the same application, is
        /// reported as not synchronized and comes back equal (CP self-documentation and system CP values read back
        /// as written).
        /// </summary>
        [Fact]
        public void AnUnchangedProfileSynchronizesToItself()
        {
            string apd = File.ReadAllText(Host.SampleApd);
            WrapperPlugInLON lon = new WrapperPlugInLON();
            string device = "FX15";
            lon.Initialize(ref device, "SI", Host.DataPath);
            Assert.True(lon.IsDeviceSupported("FX15"));
            Assert.False(lon.IsDeviceSupported("FXGEN"));
            string profile = "";
            Host.WhenShown<SelectMapping>(selection =>
            {
                ((RadioButton)selection.GetType().GetField("btnFastMap", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(selection)).Checked = true;
                Host.WhenShown<LONPlugInForm>(form => Host.Call(form, "btnConfirm_Click", form, EventArgs.Empty));
                Host.Call(selection, "btnConfirm_Click", selection, EventArgs.Empty);
            });
            lon.LaunchPlugIn(apd, ref profile);
            Host.ThrowIfFailed();

            string synchronized = profile;
            bool changed = true;
            lon.SynchronizePlugIn(apd, ref synchronized, ref changed);

            Assert.False(changed);
            Assert.Equal(profile, synchronized);
            // The application's CPs apply to the functional block 1, in the device's own scope 6.
            Assert.Contains("PointKey=\"PGeneric_Profile\\CPS\\CP1\" SelfDoc=\"1,1,6\\x80,0,2,1\"", profile);
        }
    }
}
