/*
 * Checks that the UI logger, bound to a RichTextBox pane, saves its added lines to a file in the
 * order they were added, and that a save after clearing no longer holds them.
 */
using System;
using System.IO;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.Logger;
using Xunit;

namespace BACnetUI.Tests
{
    public class LoggerTests
    {
        [Fact]
        public void LoggerPaneSavesItsLinesAndClearEmptiesIt()
        {
            // A fresh GUID in the file name keeps separate runs from sharing a file.
            string path = Path.Combine(Path.GetTempPath(), "BACnetUI.Tests.log." + Guid.NewGuid().ToString("N") + ".txt");
            UILoggerManager logger = new UILoggerManager();
            using (RichTextBox pane = new RichTextBox())
            {
                logger.SetControlReference(pane);
                logger.AddLineToLogger("Scan started");
                logger.AddLineToLogger("3 devices found");
                try
                {
                    logger.UISaveLoggerContent(path);
                    string saved = File.ReadAllText(path);
                    // The text of a saved line follows a "  :  " separator; only the separator and
                    // the text are checked.
                    Assert.Contains("  :  Scan started", saved);
                    Assert.True(saved.IndexOf("Scan started") < saved.IndexOf("3 devices found"));

                    logger.ClearLogger();
                    // This save reuses the same path, so the assertion below reads the file
                    // written after the clear.
                    logger.UISaveLoggerContent(path);
                    Assert.DoesNotContain("Scan started", File.ReadAllText(path));
                }
                finally
                {
                    File.Delete(path);
                }
            }
        }
    }
}
