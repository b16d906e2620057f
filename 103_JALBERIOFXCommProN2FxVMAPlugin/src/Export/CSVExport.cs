/*
 * Writes one semicolon-separated file per device that is both marked for testing and online during
 * the test, into the destination folder. Each file has a Position;Flow header and one row per
 * sample of the device's first box flow test result. Each number passes through _NormalizeField,
 * so it uses a dot as decimal separator and never contains the field separator.
 */
using System;
using System.Collections.Generic;
using System.IO;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;
using System.Globalization;
using JALBERIO.FXCommProN2.Client;
namespace JALBERIO.FXCommProN2.FxVMAPlugin.Export
{
    public class CSVExport
    {
        #region Private Variables

        private const string _kOutputFileExtension = "csv";
        private const string _kFieldSeparator = ";";

        private string _destinationPath;
        private List<IFxVMADeviceData> _deviceData;

        #endregion

        #region CSVExport Constructors

        public CSVExport(string destinationPath, List<IFxVMADeviceData> deviceData)
        {
            this._destinationPath = destinationPath;
            this._deviceData = deviceData;
        }
        #endregion

        #region IFxVMAExport Members

        public void DoExport()
        {
            const string kOutputFieldSeparator = ";";
 
            string line = string.Empty;
            string fileName;
            StreamWriter sw;
            int i;

            foreach (IFxVMADeviceData item in _deviceData)
            {
                if (item.NetStatusDuringTest == NetworkStatus.Online && item.ToBeTested)
                {
                    // The name joins the folder with a backslash, a timestamp to the second and
                    // the device name. Two devices with the same name exported in the same second
                    // share one file, and the second one overwrites it because append is false.
                    fileName = _destinationPath + "\\" + DateTime.Now.ToString("yyyyMMddhhmmss") + "_" + ((IN2Device)item.IN2Device).Name + "." + _kOutputFileExtension;

                    sw = new StreamWriter(fileName, false);

                    line = "Position" + kOutputFieldSeparator + "Flow";

                    sw.WriteLine(line);


                    for (i = 0; i < item.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples.Count; i++)
                    {

                        line = string.Empty;
                        // Position is rounded to a whole number and gets a percent sign after
                        // normalizing, while flow keeps three decimals. For example, position 49.6
                        // and flow 0.12345 give the row 50%;0.123. Math.Round rounds midpoints to
                        // even here, so 0.5 becomes 0.
                        line += _NormalizeField(Math.Round(item.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples[i].Position, 0).ToString(), true) + "%" + kOutputFieldSeparator;
                        line += _NormalizeField(Math.Round(item.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples[i].Flow, 3).ToString(), true);
                        sw.WriteLine(line);
                    }

                    sw.Flush();
                    sw.Close();
                    sw.Dispose();
                }
            }

        }

        /// <summary>
        /// For numeric fields the current culture's decimal separator is swapped for a dot, so 1,5
        /// under a comma culture becomes 1.5. Then any semicolon is replaced with a space, because
        /// the separator is not a space. Text fields only get the second step.
        /// </summary>
        private string _NormalizeField(string field, bool isNumeric)
        {
            string returnField = field;
            string ApostropheReplacement;
            if ((_kFieldSeparator).Equals(" "))
                ApostropheReplacement = _kFieldSeparator;
            else
                ApostropheReplacement = " ";

            if (isNumeric)
                returnField = returnField.Replace(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".");

            returnField = returnField.Replace(_kFieldSeparator, ApostropheReplacement);

            return returnField;
        } 

        #endregion
    }
}
