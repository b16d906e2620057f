/*
 * Explores the FX15 from its sample .prn and opens template definition on it. nvoSupplyTemp is
 * added to the watch by calling the profile manager's PerformOperation with WatchAdd. The watch
 * template is saved and the device's watch data exported, and both files must name the point with
 * no error message shown.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.UI;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class WatchTests
    {
        private readonly N2Program _app;

        public WatchTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        [Fact]
        public void WatchTemplateDefinedOnTheDeviceIsSavedAndItsDataExported()
        {
            // The export reuses the template's GUID name with an .xls extension, so one name
            // covers both files.
            string template = Path.Combine(Path.GetTempPath(), "N2UI." + Guid.NewGuid().ToString("N") + ".N2tem");
            string export = Path.ChangeExtension(template, ".xls");
            try
            {
                _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15.PRN"));
                _app.DeviceMenu("1", "KEY_CM_DEV_EXPLORE_PROFILE");
                _app.DeviceMenu("1", "KEY_CM_DEV_DEFINE_TEMPLATE");

                // The supply temperature dragged from the profile onto the template view.
                IN2Device fx = _app.DeviceItems().First(i => i.N2Device.N2Address == "1").N2Device;
                // The point is searched by long name across all regions. First throws if the
                // explored profile lacks it.
                ICommProN2Point supply = fx.N2Profile.Regions.SelectMany(r => r.N2Points).First(p => p.LongName == "nvoSupplyTemp");
                // Calling the operation directly stands for dragging the point onto the template
                // view.
                _app.Call("PerformOperation", _app.Get<object>("_UIProfMngr"), new UIPointOperationEventArgs(new List<ICommProN2Point> { supply }, eUIOperationType.WatchAdd));

                // File > Save watch template, enabled as the File menu opens.
                _app.AnswerFileDialog(template);
                _app.Click("KEY_MNUBAR_SAVE_WATCH_TEMPLATE");
                Assert.Contains("nvoSupplyTemp", File.ReadAllText(template));

                _app.AnswerFileDialog(export);
                _app.Operate(eUIOperationType.ExportDeviceWatchData);
                Assert.Contains("nvoSupplyTemp", File.ReadAllText(export));
                // Only messages starting with "Error" fail the test.
                Assert.Empty(_app.Messages.Where(m => m.StartsWith("Error")));
            }
            finally
            {
                // File.Delete does not throw for a missing file, so cleanup holds even if a step
                // failed before writing.
                File.Delete(template);
                File.Delete(export);
            }
        }
    }
}
