/*
 * Tests drive the document wrapper: a WordApplication creates a document, builds tables and
 * inserts text at the current position, then saves to a temp .doc file. The file is read back as
 * lines, with a table row's cells on one line separated by tabs. Every test quits the application
 * in finally, so no instance is left running when an assert fails.
 */
using System;
using System.Drawing;
using System.IO;
using JALBERIO.FX.WordComponent;
using JALBERIO.FX.WordComponent.Exception;
using Xunit;

namespace WordComponent.Tests
{
    public class WordDocumentationTests
    {
        // The sequence the profile documentation builders (079, 080) follow: title table, heading,
        // a table whose rows are added one by one under the title row, then Save, Close, Quit.
        [Fact]
        public void DocumentationWritesHeadingTableRowsAndFooter()
        {
            string file = Path.Combine(Path.GetTempPath(), "WordComponentTests_" + Guid.NewGuid().ToString("N") + ".doc");
            WordApplication app = new WordApplication();
            WordDocument doc = null;
            try
            {
                app.ShowProgressBar();
                doc = app.CreateDocument(file);
                // Tables are created through the application at the current position of the
                // current document.
                WordTable table = app.CreateTable(1, 1);
                WordCell cell = table.Cell(1, 1);
                cell.Range.Alignment = WdAlignment.Center;
                cell.Range.Text = "LON View";
                cell.BackgroundColor = Color.LightGray;
                doc.InsertNewLine();
                doc.InsertText("Network Variables:");
                doc.InsertNewLine();
                table = app.CreateTable(1, 2);
                table.Cell(1, 1).Range.Text = "Name";
                table.Cell(1, 2).Range.Text = "Direction";
                app.SetPercentage(50);
                foreach (string[] nv in new[] { new[] { "nviTemp", "Input" }, new[] { "nvoTemp", "Output" } })
                {
                    // InsertRow appends at the end, so GetRowCount is the 1-based index of the new
                    // row. One title row plus two rows gives 3.
                    table.InsertRow();
                    table.Cell(table.GetRowCount(), 1).Range.Text = nv[0];
                    table.Cell(table.GetRowCount(), 2).Range.Text = nv[1];
                }
                Assert.Equal(3, table.GetRowCount());
                doc.Save();
            }
            finally
            {
                // Cleanup follows the order of the other tests: hide the progress bar, close the
                // document only if it was created, then quit.
                app.HideProgressBar();
                if (doc != null)
                    doc.Close();
                app.Quit();
            }

            string[] lines = File.ReadAllLines(file);
            File.Delete(file);
            int view = Array.IndexOf(lines, "LON View");
            Assert.True(view >= 0);
            // The line right after the title is skipped, because one line separates the title
            // table from the heading.
            Assert.Equal(new[] { "Network Variables:", "Name\tDirection", "nviTemp\tInput", "nvoTemp\tOutput" },
                new[] { lines[view + 2], lines[view + 3], lines[view + 4], lines[view + 5] });
            // The footer is never written in this test, yet the last line must carry the file
            // path, two tabs and the page count.
            Assert.Equal(file + "\t\tPage 1 of 1", lines[lines.Length - 1]);
        }

        [Fact]
        public void TableErrorsAreReportedAsWordExceptions()
        {
            WordApplication app = new WordApplication();
            try
            {
                // Creating a table needs a current document, so the call fails before
                // CreateDocument.
                WordException noDocument = Assert.Throws<WordException>(() => app.CreateTable(1, 1));
                Assert.EndsWith("No current document is defined", noDocument.Message);

                string file = Path.Combine(Path.GetTempPath(), "WordComponentTests_" + Guid.NewGuid().ToString("N") + ".doc");
                WordDocument doc = app.CreateDocument(file);
                WordTable table = app.CreateTable(1, 2);
                // Column 3 of a two-column table is expected to fail with this message.
                WordException badColumn = Assert.Throws<WordException>(() => table.SetColumWidth(3, 40f));
                Assert.EndsWith("Cell width is too small", badColumn.Message);
                doc.Close();
                File.Delete(file);
            }
            finally
            {
                app.Quit();
            }
        }

        // MoveHome puts a title before the text; MoveEnd then appends after the last character.
        [Fact]
        public void MoveEndAppendsAfterTheLastCharacter()
        {
            string file = Path.Combine(Path.GetTempPath(), "WordComponentTests_" + Guid.NewGuid().ToString("N") + ".doc");
            WordApplication app = new WordApplication();
            try
            {
                WordDocument doc = app.CreateDocument(file);
                doc.InsertText("body");
                app.MoveHome();
                doc.InsertText("Title");
                app.MoveEnd();
                doc.InsertText(" end");
                doc.Save();
                doc.Close();
            }
            finally
            {
                app.Quit();
            }

            string[] lines = File.ReadAllLines(file);
            File.Delete(file);
            int title = Array.IndexOf(lines, "Title");
            Assert.True(title >= 0);
            // The title ends up on its own line directly above "body end", so " end" was appended
            // after "body".
            Assert.Equal("body end", lines[title + 1]);
        }
    }
}
