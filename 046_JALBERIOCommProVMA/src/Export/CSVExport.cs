/*
 * Writes one semicolon-separated file for each device that is marked ToBeTested and was Online
 * during the test, using the samples of the device's first box flow test object. DoExport names
 * each file from the current time and the device name. It writes a Position;Flow header and then
 * one row per sample, and _NormalizeField makes each number culture-independent before it is
 * joined into a row.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Globalization;

using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA.Export
{
    internal class CSVExport
    {
        private const string _kOutputFileExtension = "csv";
        private const string _kFieldSeparator = ";";

        private string _destinationPath = null;
        private List<IFxVMADeviceData> _deviceData = null;

        internal CSVExport(string destinationPath, List<IFxVMADeviceData> deviceData)
        {
            _destinationPath = destinationPath;
            _deviceData = deviceData;
        }

        internal void DoExport()
        {
            string csvRigaIntestazione = string.Empty;
            foreach (IFxVMADeviceData ffxDevice in _deviceData)
            {
                // Devices that were not tested or were offline get no file at all.
                if (ffxDevice.NetStatusDuringTest == eFxVMANetworkStatus.Online && ffxDevice.ToBeTested)
                {
                    // Files go into _destinationPath, which must already exist. The false argument
                    // makes StreamWriter overwrite any file with the same name.
                    string destinationFile = _destinationPath + "\\" + DateTime.Now.ToString("yyyyMMddhhmmss") + "_" + ffxDevice.Name + ".csv";
                    StreamWriter sw = new StreamWriter(destinationFile, false);

                    // Riga d'intestazione del foglio Excel
                    //
                    csvRigaIntestazione = "Position" + _kFieldSeparator + "Flow";

                    sw.WriteLine(csvRigaIntestazione);

                    for (int flowPointIndex = 0;
                         flowPointIndex < ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples.Count;
                         flowPointIndex++)
                    {
                        csvRigaIntestazione = string.Empty;
                        // Position is rounded to a whole number and followed by %, so 37.6 becomes
                        // "38%". Flow on the next line keeps three decimals, so 12.3456 becomes
                        // 12.346.
                        csvRigaIntestazione += _NormalizeField(Math.Round((float)ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples[flowPointIndex].Position, 0).ToString(), true) + "%" + _kFieldSeparator;
                        csvRigaIntestazione += _NormalizeField(Math.Round((float)ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples[flowPointIndex].Flow, 3).ToString(), true);
                        sw.WriteLine(csvRigaIntestazione);
                    }

                    sw.Flush();
                    sw.Close();
                    sw.Dispose();
                }
            }
        }

        private string _NormalizeField(string field, bool isNumeric)
        {
            string locField = field;
            string ofKiller;

            // With the separator set to ';', the replacement character is a space. The branch
            // picks ';' only when the separator constant is itself a space.
            if (_kFieldSeparator.Equals(" "))
                ofKiller = ";";
            else
                ofKiller = " ";

            if (isNumeric)
            {
                // Numbers always use '.' as the decimal separator, so a comma-decimal culture's
                // "12,346" is written as "12.346".
                locField = locField.Replace(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator,
                    ".");
            }

            locField = locField.Replace(_kFieldSeparator, ofKiller);

            return locField;
        }
    }
}
