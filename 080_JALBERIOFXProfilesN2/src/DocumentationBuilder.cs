/*
 * Exports a profile's network points to a Word document as a table and reports failure as a
 * message instead of throwing. The constructor stores the profile, target file name and measure
 * system, and Write does all the work: it starts a Word instance with a progress bar, adds a
 * one-cell banner table, then a seven-column table with a header row. It then adds one row per
 * on-network point of every region, saves, and always hides the progress bar, closes the document
 * and quits Word.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;
using JALBERIO.FX.WordComponent;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Profiles.N2
{


    /// <summary>
    /// Documentation profile builder for template
    /// </summary>
    public class DocumentationBuilder
    {
        private IN2Profile _profile;
        private MeasureSystem _measureSystem;
        private string _fileName = "";

        /// <summary>
        /// Seven headings, one per column of the main table; heading at index i is written to
        /// column i + 1, so this order must match the cell order used for point rows.
        /// </summary>
        private string[] _title = new string[] { "Point Type", "Point Address", "Direction", "Long name", "Short name", "Default value", "Unit of measure" };

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="profile"></param>
        /// <param name="filename"></param>
        public DocumentationBuilder(IN2Profile profile, String filename, MeasureSystem measureSystem)
        {
            _fileName = filename;
            _profile = profile;
            _measureSystem = measureSystem;
        }
        /// <summary>
        /// Write Profile file.
        /// </summary>
        /// <returns>Error message, empty if OK.</returns>
        public String Write()
        {
            // Stays empty on success; only the catch block sets it, so an empty return means the
            // document was saved.
            String sMsg = "";

            // These checks return before Word is started or the cursor is changed, so nothing
            // needs cleanup on these paths.
            if (String.IsNullOrEmpty(_fileName)) return "Empty file name.";
            if (_profile == null) return "Unknown profile.";
            // Kept so the cursor can be restored after the finally block has run.
            Cursor oPrevCursor = Cursor.Current;
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // Declared null outside the try so the finally block can tell which Word objects were
            // actually created before a failure.
            WordApplication oWordApplication = null;
            WordDocument oWordDocument = null;
            try
            {
                // Word cell indexes are 1-based, so the header row is row 1.
                int iCurrentRow = 1;
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                oWordApplication = new WordApplication();

                oWordApplication.ShowProgressBar();
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                oWordDocument = oWordApplication.CreateDocument(_fileName);

                oWordApplication.SetPercentage(1);
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // One-cell banner table above the main table.
                WordTable oWordTable = oWordApplication.CreateTable(1, 1);
                oWordDocument.FontBold = Convert.ToInt32(true);
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                WordCell oWordCell = oWordTable.Cell(1, 1);
                oWordCell.Range.Alignment = WdAlignment.Center ;
                oWordCell.Range.BaselineAlignment  = WdBaselineAlignment.Center;
                oWordCell.Range.Text = "N2Open View";
                oWordCell.BackgroundColor = System.Drawing.Color.LightGray;
                oWordApplication.SetPercentage(5);

                oWordDocument.FontSize = 8;
                oWordDocument.FontBold = Convert.ToInt32(true);
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                oWordDocument.InsertNewLine();

                // Widths of the seven columns add up to 441, with the long name column taking 201
                // of them.
                oWordTable = oWordApplication.CreateTable(1, 7);
                oWordTable.SetColumWidth(1, 40);
                oWordTable.SetColumWidth(2, 30);
                oWordTable.SetColumWidth(3, 40);
                oWordTable.SetColumWidth(4, 201);
                oWordTable.SetColumWidth(5, 60);
                oWordTable.SetColumWidth(6, 40);
                oWordTable.SetColumWidth(7, 30);
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                oWordApplication.SetPercentage(8);

                // Fills row 1 with the centred, grey-shaded headings.
                for (int iTitleId = 0; iTitleId < _title.Length; iTitleId++)
                {
                    oWordCell = oWordTable.Cell(iCurrentRow, iTitleId + 1);
                    oWordCell.Range.Alignment = WdAlignment.Center;
                    oWordCell.Range.BaselineAlignment = WdBaselineAlignment.Center;
                    oWordCell.Range.Text = _title[iTitleId];
                    oWordCell.BackgroundColor = System.Drawing.Color.LightGray;
                }

                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                oWordApplication.SetPercentage(13);
                oWordTable.InsertRow();
                iCurrentRow++;

                // Formats the new second row with a white background and plain 8-point text, after
                // the grey bold header row.
                for (int iTitleId = 0; iTitleId < _title.Length; iTitleId++)
                {
                    oWordCell = oWordTable.Cell(iCurrentRow, iTitleId + 1);
                    oWordCell.BackgroundColor = System.Drawing.Color.White;
                    oWordDocument.FontSize = 8;
                    oWordDocument.FontBold = Convert.ToInt32(false);
                }

                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                oWordApplication.SetPercentage(16);

                // Running progress value; each region adds its step once per point and once more
                // after its points.
                int iPercentValue = 12;
                double dStepValue;
                foreach (IN2Region oRegion in _profile.Regions)
                {
                    if (oRegion.NumberOfPoints > 0)
                    {
                        // Splits about 12 progress units over the region's points plus one final
                        // step, e.g. 3 points give 12 / 4 = 3 per step, 3 + 3 + 3 + 3 = 12 in all.
                        dStepValue = 12 / (oRegion.NumberOfPoints + 1);
                    }
                    else
                    {
                        dStepValue = 12;
                    }

                    foreach (IN2Point oPoint in oRegion.Points)
                    {
                        // Only points flagged OnTheNetwork get a row, but progress still advances
                        // for every point. A point that is not an N2Point makes this cast throw,
                        // which ends the export through the catch block.
                        if (((N2Point)oPoint).OnTheNetwork)
                        {

                            oWordTable.InsertRow();
                            iCurrentRow++;
                            oWordCell = oWordTable.Cell(iCurrentRow, 1);
                            oWordCell.Range.Alignment = WdAlignment.Left;
                            oWordCell.Range.Text = oRegion.Name;

                            oWordCell = oWordTable.Cell(iCurrentRow, 2);
                            oWordCell.Range.Alignment = WdAlignment.Center;
                            oWordCell.Range.Text = Convert.ToString(oPoint.PRNNumber);

                            oWordCell = oWordTable.Cell(iCurrentRow, 3);
                            oWordCell.Range.Alignment = WdAlignment.Left;
                            // Any direction other than Input is shown as "Output".
                            oWordCell.Range.Text = (oPoint.Item.Direction == eDirection.Input) ? "Input" : "Output";

                            oWordCell = oWordTable.Cell(iCurrentRow, 4);
                            oWordCell.Range.Alignment = WdAlignment.Justify;
                            oWordCell.Range.Text = oPoint.LongName;

                            oWordCell = oWordTable.Cell(iCurrentRow, 5);
                            oWordCell.Range.Alignment = WdAlignment.Left;
                            oWordCell.Range.Text = oPoint.ShortName;

                            oWordCell = oWordTable.Cell(iCurrentRow, 6);
                            // The default value column shows numbers in the chosen measure system,
                            // enums as "number, text", and "-" when there is no value or another
                            // value type.
                            if (oPoint.Item.Value != null && oPoint.Item.Value is NumericValue)
                            {
                                oWordCell.Range.Alignment = WdAlignment.Right;
                                NumericValue oNumericValue = (NumericValue)oPoint.Item.Value;
                                // Sets the measure system on the point's value object itself, so
                                // ToString formats it in that system.
                                oNumericValue.System = (eMeasureSystem)_measureSystem;
                                string sValue = oNumericValue.ToString();
                                oWordCell.Range.Text = sValue;
                            }
                            else if (oPoint.Item.Value != null && oPoint.Item.Value is EnumValue)
                            {
                                oWordCell.Range.Alignment = WdAlignment.Left;
                                oWordCell.Range.Text = Convert.ToString(((EnumValue)oPoint.Item.Value).ToNumeric()) + ", " + ((EnumValue)oPoint.Item.Value).ToString();
                            }
                            else
                            {
                                oWordCell.Range.Alignment = WdAlignment.Center;
                                oWordCell.Range.Text = "-";
                            }

                            // The unit column is filled only for numeric types; for other types
                            // its cell is left empty.
                            if (oPoint.Item.Type != null && oPoint.Item.Type is INumericType)
                            {
                                oWordCell = oWordTable.Cell(iCurrentRow, 7);
                                oWordCell.Range.Alignment = WdAlignment.Center;
                                INumericType oNumericType = (INumericType)oPoint.Item.Type;
                                // Looks up the unit for the chosen measure system in the type's
                                // UnitsOfMeasures.
                                oWordCell.Range.Text = oNumericType.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Unit.Label;
                            }
                        }

                        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                        iPercentValue += (int)dStepValue;
                        oWordApplication.SetPercentage(iPercentValue);
                    }
                    // Extra step after each region's points, so a region's total matches the point
                    // count plus one used for the step.
                    iPercentValue += (int)dStepValue;
                    oWordApplication.SetPercentage(iPercentValue);
                }

                // Reached only if every row was written; any exception skips the save.
                oWordDocument.Save();
            }
            catch (Exception oException)
            {
                // The exception's message becomes the return value, so callers must check for a
                // non-empty string instead of catching.
                sMsg = oException.Message;
            }
            finally
            {
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // Runs on success and failure: the progress bar is hidden, then the document is
                // closed before Word quits.
                if (oWordApplication != null) oWordApplication.HideProgressBar();
                if (oWordDocument != null) oWordDocument.Close();
                if (oWordApplication != null) oWordApplication.Quit();

            }
            // Restores the cursor saved before the export.
            Cursor.Current = oPrevCursor;
            return sMsg;
        }
    }
}
