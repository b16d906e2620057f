/*
 * Writes a single tab-separated text report covering every device that is marked for testing and
 * online during the test. A header row from CreateHeaderTable comes first. Each device then gets a
 * row with its name, N2 address, the flow at each test step, the rated box flow and a localized
 * error summary from DescritTestErrorSummary. For two-way hysteresis tests the first row is
 * labelled Increasing and a Decreasing row follows. Which samples are read, and in what order,
 * depends on the hysteresis mode and the starting mode.
 */
using System;
using System.IO;
using System.Windows.Forms;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Client;
using System.Resources;
using System.Text;
namespace JALBERIO.FXCommProN2.FxVMAPlugin.Export
{
    public class TxtExport
    {
        #region Private Variables

        private string _destinationPath;
        private int _decimalDigitValue;
        private List<IFxVMADeviceData> _deviceData;
        private ResourceManager _rsm;

        #endregion

        #region TxtExport Constructors

        /// <summary>
        /// The resource manager supplies the localized device header label and the error names.
        /// </summary>
        public TxtExport(string destinationPath, List<IFxVMADeviceData> deviceData, ResourceManager rsm)
        {
            this._destinationPath = destinationPath;
            this._deviceData = deviceData;
            this._rsm = rsm;
        }

        #endregion

        #region IFxVMAExport Members

        public void DoExport()
        {
            System.Collections.ObjectModel.ReadOnlyCollection<TestSample> iter = null;
            StringBuilder line = new StringBuilder();
            // One file holds all devices and is named only by a timestamp to the second, so two
            // exports in the same second write to the same path.
            string writeFilePath = _destinationPath + "\\" + DateTime.Now.ToString("yyyyMMddhhmmss") + ".txt";
            int nTestSteps = 0;
            bool startBoxFromOpen = false;
            bool oneWayHysteresis = false;

            // The using block closes the writer even if reading a device's results throws part way
            // through.
            using (StreamWriter sw = new StreamWriter(writeFilePath))
            {
                sw.WriteLine(CreateHeaderTable());

                foreach (IFxVMADeviceData devData in this._deviceData)
                {
                    if (devData.ToBeTested && devData.NetStatusDuringTest == NetworkStatus.Online)
                    {
                        // The builder is reused across devices, so it is emptied before each
                        // device's row.
                        line.Remove(0, line.Length);
                        line.AppendFormat("{0}\t", ((IN2Device)devData.IN2Device).Name);
                        line.AppendFormat("{0}\t", ((IN2Device)devData.IN2Device).N2Address);

                        // Only the first box flow test object of each device is read. With N test
                        // steps, the indexes used below reach N for one-way tests and 2N for
                        // two-way tests.
                        iter = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
                        nTestSteps = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps;
                        oneWayHysteresis = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay;
                        startBoxFromOpen = (devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.StartingMode == ActuatorStartingMode.Open);
                        // The Increasing label fills the Command column that the header adds only
                        // for two-way tests.
                        if (!oneWayHysteresis)
                        {
                            line.AppendFormat("{0}\t", "Increasing");
                        }
                        if (oneWayHysteresis || (!oneWayHysteresis && !startBoxFromOpen))
                        {
                            // One-way starting closed reads samples 0 to N. One-way starting open
                            // reads N down to 0, because the step is -1 and the loop stops below
                            // 0. Two-way starting closed reads 0 to N. With N = 3 these are
                            // 0,1,2,3 or 3,2,1,0.
                            for (int i = startBoxFromOpen ? nTestSteps : 0; i <= nTestSteps && i >= 0; i += startBoxFromOpen ? -1 : 1)
                            {
                                line.AppendFormat("{0}\t", Math.Round(iter[i].Flow, _decimalDigitValue).ToString());
                            }
                        }
                        else if(!oneWayHysteresis)
                        {
                            // Two-way starting open uses the second half of the samples for the
                            // increasing pass, N to 2N. With N = 3 that is 3,4,5,6.
                            for (int i = nTestSteps; i <= nTestSteps * 2 && i >= nTestSteps; i++)
                            {
                                line.AppendFormat("{0}\t", Math.Round(iter[i].Flow, _decimalDigitValue).ToString());
                            }
                        }
                        // Rated flow and the error summary appear only on a device's first row;
                        // the Decreasing row has no such columns.
                        line.AppendFormat("{0}\t", devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.RatedBoxFlow.ToString());
                        line.AppendFormat("{0}", DescritTestErrorSummary(devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestErrorSummary.RawValue()));
                        sw.WriteLine(line.ToString());

                        if (!oneWayHysteresis)
                        {
                            line.Remove(0, line.Length);
                            // Two leading tabs leave the name and address columns empty, so
                            // Decreasing lands under the Command header.
                            line.AppendFormat("\t\t{0}\t", "Decreasing");
                            
                            // Two-way starting open reads N down to 0, and starting closed reads
                            // 2N down to N. With N = 3 that gives 3,2,1,0 or 6,5,4,3, so both rows
                            // of a device include sample N.
                            for (int i = startBoxFromOpen ? nTestSteps : nTestSteps * 2; i <= nTestSteps * 2 && i >= (startBoxFromOpen ? 0 : nTestSteps); i--)
                            {
                                line.AppendFormat("{0}\t", Math.Round(iter[i].Flow, _decimalDigitValue).ToString());
                            }
                            
                            sw.WriteLine(line.ToString());
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Turns the error byte into a comma-separated list of localized names. Returns an empty
        /// string when no bit is set.
        /// </summary>
        private string DescritTestErrorSummary(byte errSum)
        {
            StringBuilder retValue = new StringBuilder();
            int intErrSum = Convert.ToInt32(errSum);

            // (x | m) == 255 holds only when every bit that is 0 in m is set in x. So 254 tests
            // bit 0 (value 1), 253 bit 1, up to 127 for bit 7.
            if ((intErrSum | 254) == 255)
            {
                retValue.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(_rsm, "EN2BOXFLOWTESTERRORSUMMARY.ELARGEDPOFFSET"));
            }

            if ((intErrSum | 253) == 255)
            {
                // The separator is added only after an earlier bit has already added a name, and
                // names appear in bit order. For example, errSum 5 (bits 0 and 2) gives the first
                // and third names joined by a comma.
                if (retValue.Length > 0)
                    retValue.Append(", ");
                retValue.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(_rsm, "EN2BOXFLOWTESTERRORSUMMARY.EFLOWNOTRELIABLE"));
            }

            if ((intErrSum | 251) == 255)
            {
                if (retValue.Length > 0)
                    retValue.Append(", ");
                retValue.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(_rsm, "EN2BOXFLOWTESTERRORSUMMARY.EDAMPERNOTRESPONDING"));
            }

            if ((intErrSum | 247) == 255)
            {
                if (retValue.Length > 0)
                    retValue.Append(", ");
                retValue.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(_rsm, "EN2BOXFLOWTESTERRORSUMMARY.EPOORFLOWRESPONSE"));
            }

            if ((intErrSum | 239) == 255)
            {
                if (retValue.Length > 0)
                    retValue.Append(", ");
                retValue.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(_rsm, "EN2BOXFLOWTESTERRORSUMMARY.EINSUFFICITNFLOW"));
            }

            if ((intErrSum | 223) == 255)
            {
                if (retValue.Length > 0)
                    retValue.Append(", ");
                retValue.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(_rsm, "EN2BOXFLOWTESTERRORSUMMARY.EEXCESSIVEFLOW"));
            }

            if ((intErrSum | 191) == 255)
            {
                if (retValue.Length > 0)
                    retValue.Append(", ");
                retValue.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(_rsm, "EN2BOXFLOWTESTERRORSUMMARY.ENOTINCREASINGFLOW"));
            }

            if ((intErrSum | 127) == 255)
            {
                if (retValue.Length > 0)
                    retValue.Append(", ");
                retValue.AppendFormat("{0}", FxVMAUtils.GetGenericConstFromResx(_rsm, "EN2BOXFLOWTESTERRORSUMMARY.EEXCESSIVEHYSTERESISI"));
            }

            return retValue.ToString();
        }

        /// <summary>
        /// Builds the header from the first selected, online device only. Its step count sets the
        /// percentage columns and its hysteresis mode decides whether a Command column appears.
        /// Rows of other devices line up with the header only if they use the same settings.
        /// </summary>
        private string CreateHeaderTable()
        {
            StringBuilder line = new StringBuilder();
            decimal step = 0;
            bool oneWayHysteresis = false;
            int nTestSteps = 0;

            foreach (IFxVMADeviceData devData in this._deviceData)
            {
                if (devData.ToBeTested && devData.NetStatusDuringTest == NetworkStatus.Online)
                {
                    _ = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
                    nTestSteps = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps;
                    _ = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.StartingMode;
                    oneWayHysteresis = devData.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay;
                    break;
                }
            }

            line.AppendFormat("{0}\t", FxVMAUtils.GetGenericConstFromResx(_rsm, "TABLE_WORD_EXPORT_HEADER_DEVICE"));
            // Only the device label is localized; Address, Command, Rated box flow and Error
            // Summary are fixed English text.
            line.AppendFormat("{0}\t", "Address");

            if (!oneWayHysteresis)
            {
                line.AppendFormat("{0}\t", "Command");
            }
            // This is integer division: 3 steps gives 33, so the columns are 0%, 33%, 66% and a
            // forced 100% (3*33 would be 99). With no selected, online device, nTestSteps stays 0
            // and step is left at 0.
            step = nTestSteps > 0 ? 100 / nTestSteps : 0;
            // This gives N + 1 columns, one for each flow value that a data row writes per pass.
            for (int i = 0; i <= nTestSteps; i++)
            {
                if (i == nTestSteps)
                    line.Append("100%\t");
                else
                    line.AppendFormat("{0}%\t", (i * Math.Round(step, 0)).ToString());
            }
            line.AppendFormat("{0}\t", "Rated box flow");
            line.AppendFormat("{0}", "Error Summary");
            return line.ToString();
        }
        #endregion
    }
}
