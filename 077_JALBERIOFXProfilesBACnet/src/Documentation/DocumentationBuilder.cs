/*
 * Drives the Word wrapper to produce a shaded "BACnet View" heading cell, an intro line with the
 * application name, a bold header row, and then one row per profile object, updating a progress
 * bar as it goes. The finally block always hides the bar and quits Word, whether or not saving
 * succeeded.
 */
using System;
using System.Drawing;
using JALBERIO.FX.WordComponent;
using FXIf = JALBERIO.FX.Profiles.BACnet.Interfaces;
using BACCore = JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet.Documentation
{
    /// <summary>
    /// Writes a BACnet profile to a Word file: a title, then one table row per object with its
    /// name, type, instance and the FX point its present value is linked to.
    /// </summary>
    internal class DocumentationBuilder
    {
        /// <summary>
        /// These header texts set the table's column count, and the row-filling code writes to
        /// columns 1 to 4 by position, so their order must match.
        /// </summary>
        private string[] _title = new string[] { "Object Name", "Object Type", "Instance", "FX Point" };

        public DocumentationBuilder()
        {
        }

        public void Write(FXIf.IBACnetProfile profile, string appName, string fileName)
        {
            WordApplication app = new WordApplication();
            WordDocument doc = null;
            try
            {
                app.ShowProgressBar();
                doc = app.CreateDocument(fileName);
                WordTable table = app.CreateTable(1, 1);
                // The wrapper takes bold as an int, and Convert turns true into 1 and false into
                // 0. Bold stays on through the header table and is switched off before the data
                // rows.
                doc.FontBold = Convert.ToInt32(true);
                WordCell cell = table.Cell(1, 1);
                cell.Range.Alignment = WdAlignment.Center;
                cell.Range.Text = "BACnet View";
                cell.BackgroundColor = Color.LightGray;
                doc.InsertNewLine();
                doc.FontSize = 8;
                doc.InsertText(appName + " - BACnet Objects:");
                doc.InsertNewLine();
                doc.InsertNewLine();

                table = app.CreateTable(1, _title.Length);
                for (int i = 0; i < _title.Length; i++)
                {
                    cell = table.Cell(1, i + 1);
                    cell.Range.Alignment = WdAlignment.Center;
                    cell.Range.Text = _title[i];
                    cell.BackgroundColor = Color.LightGray;
                }
                doc.FontBold = Convert.ToInt32(false);

                // Word table cells are 1-based and row 1 is the header, so the first object goes
                // into row 2.
                int row = 1;
                foreach (FXIf.IFXBACnetObject obj in profile.FXBACnetObjs)
                {
                    table.InsertRow();
                    row += 1;
                    table.Cell(row, 1).Range.Text = obj.Name;
                    // The names of eBACnetObjectTypesSupported follow the object type numbers.
                    table.Cell(row, 2).Range.Text = ((BACCore.eBACnetObjectTypesSupported)obj.Type).ToString();
                    table.Cell(row, 3).Range.Text = obj.Identifier.ToString();
                    FXIf.IFXBACnetItemProperty presentValue = obj.GetPropertyById(BACCore.eBACnetPropertyIdentifier.PresentValue) as FXIf.IFXBACnetItemProperty;
                    // An object with no present-value property, or with one not linked to an item,
                    // leaves the FX Point cell empty.
                    if (presentValue != null && presentValue.Item != null)
                        table.Cell(row, 4).Range.Text = presentValue.Item.Name;
                    // Divides the row number by the object count plus the header row. With 3
                    // objects, rows 2, 3 and 4 give 50, 75 and 100 percent.
                    app.SetPercentage(row * 100 / (profile.FXBACnetObjs.Count + 1));
                }
                doc.Save();
            }
            finally
            {
                // Also runs when an earlier step throws. The document is closed only if
                // CreateDocument returned one.
                app.HideProgressBar();
                if (doc != null)
                    doc.Close();
                app.Quit();
            }
        }
    }
}
