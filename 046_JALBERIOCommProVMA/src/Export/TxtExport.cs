/*
 * Builds one tab-separated text report covering every device that is marked ToBeTested and was
 * Online during the test. DoExport writes a single header line from CreateHeaderTable. Each such
 * device then gets a row with its name, its address, one flow value per test step, the rated box
 * flow and a text form of its error-summary bits. Two-way tests also get a Decreasing row. All
 * values come from each device's first box flow test object, and the header columns are derived
 * from the first eligible device alone.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Collections.ObjectModel;
using System.Text;
using JALBERIO.CommPro.VMA.Interfaces;


namespace JALBERIO.CommPro.VMA.Export
{
    internal class TxtExport
    {
        private string _destinationPath = null;
        private List<IFxVMADeviceData> _deviceData = null;
        private int _decimalDigitValue;

        internal TxtExport(string destinationPath, List<IFxVMADeviceData> deviceData)
        {
            _destinationPath = destinationPath;
            _deviceData = deviceData;
        }
        internal void DoExport()
        {
            ReadOnlyCollection<TestSample> sampleResult = null;
            StringBuilder lineTable = new StringBuilder();
            // There is one file per export, named by the current time and placed in
            // _destinationPath. The using block closes it even if a device's data throws partway
            // through.
            string destinationFile = _destinationPath + "\\" + DateTime.Now.ToString("yyyyMMddhhmmss") + ".txt";
            int testSteps = 0;
            bool startingClose = false;
            bool oneWay = false;

            using (StreamWriter sw = new StreamWriter(destinationFile))
            {
                //Scriviamo l'intestazione del file
                sw.WriteLine(CreateHeaderTable());

                foreach (IFxVMADeviceData ffxDevice in _deviceData)
                {
                    if (ffxDevice.ToBeTested && ffxDevice.NetStatusDuringTest == eFxVMANetworkStatus.Online)
                    {
                        // The builder is reused across devices, so it is emptied first to keep the
                        // previous device's row from leaking in.
                        lineTable.Remove(0, lineTable.Length);
                        //Scriviamo la linea per la stampa, con un attributo per ogni cella
                        lineTable.AppendFormat("{0}\t", ffxDevice.Name);
                        lineTable.AppendFormat("{0}\t", ffxDevice.Address);
                        // Two-way tests index samples 0 to 2 × testSteps and one-way tests 0 to
                        // testSteps. TestSamples must hold that many entries, or the indexer
                        // throws.
                        sampleResult = ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
                        testSteps = ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps;
                        oneWay = ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay;
                        // startingClose is true when StartingMode is Open. Together with oneWay,
                        // it picks which slice of the samples each row prints.
                        startingClose = (ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.StartingMode == ActuatorStartingMode.Open);

                        // This label fills the Command column, which CreateHeaderTable adds only
                        // for two-way tests.
                        if (!oneWay)
                            lineTable.AppendFormat("{0}\t", "Increasing");

                        // This branch covers one-way tests and two-way tests with startingClose
                        // false. The loop walks from testSteps down to 0 when startingClose is
                        // set, otherwise from 0 up to testSteps. With testSteps 4 that is indices
                        // 4,3,2,1,0 or 0,1,2,3,4: five values for the five percent columns.
                        if (oneWay || (!oneWay && !startingClose))
                        {
                            //Il valore ritornato dal movimento incrementale, in caso di isteresi: OneOnly o 
                            // Start With close
                            for (int step = (startingClose ? testSteps : 0);
                                 step <= (int)testSteps && step >= 0;
                                 step = (startingClose ? step - 1 : step + 1))
                            {
                                lineTable.AppendFormat("{0}\t", Math.Round(sampleResult[step].Flow, _decimalDigitValue).ToString());
                            }
                        }
                        else
                        {
                            if (!oneWay)
                            {
                                //Il valore ritornato dal movimento incrementale, in caso di range two ways
                                for (int step = (int)testSteps; step <= (int)testSteps * 2 && step >= (int)testSteps; step++)
                                {
                                    lineTable.AppendFormat("{0}\t", Math.Round(sampleResult[step].Flow, _decimalDigitValue).ToString());
                                }
                            }
                        }

                        //Valore di "Rated Flow"
                        lineTable.AppendFormat("{0}\t", ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.RatedBoxFlow.ToString());
                        //Valore dell'errore
                        lineTable.AppendFormat("{0}", DescritTestErrorSummary(ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestErrorSummary.RawValue()));

                        // Each row is written as soon as it is built, and the Decreasing row below
                        // reuses the same builder.
                        sw.WriteLine(lineTable.ToString());

                        if (!oneWay)
                        {
                            //Scrittura del movimento decrement, solo in caso di isteresi: Two ways
                            lineTable.Remove(0, lineTable.Length);
                            // Two leading tabs leave the Device and Address columns empty, so
                            // Decreasing lands in the Command column.
                            lineTable.AppendFormat("\t\t{0}\t",
                                "Decreasing");

                            // The Decreasing row takes the other half of the samples. With
                            // startingClose set it walks testSteps down to 0, otherwise 2 ×
                            // testSteps down to testSteps, for example 8 down to 4 when testSteps
                            // is 4.
                            for (int step = (int)(startingClose ? testSteps : (int)(testSteps * 2));
                                     step <= ((int)(testSteps) * 2) && step >= (int)(startingClose ? 0 : testSteps);
                                 step--)
                            {
                                lineTable.AppendFormat("{0}\t", Math.Round(sampleResult[step].Flow,_decimalDigitValue).ToString());
                            }
                            sw.WriteLine(lineTable.ToString());
                        }
                    }
                }

            }
        }

        /// <summary>
        /// Turns the error-summary byte into a comma-separated list of localized texts, one per set
        /// bit. Each test ORs the byte with a mask that has every bit but one set, so the result is
        /// 0xff only when that one bit is set. Bit 0 maps to the large DP offset text and bit 7 to
        /// the excessive hysteresis text. For example, 0x05 has bits 0 and 2 set and gives the DP
        /// offset text, ", ", then the damper-not-responding text; 0 gives an empty string.
        /// </summary>
        private string DescritTestErrorSummary(byte errSum)
        {
            StringBuilder sb = new StringBuilder();
            int localErrsum = Convert.ToInt32(errSum);

            if ((localErrsum | 0xfe) == 0xff)
            {
                sb.AppendFormat("{0}",
                    FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_LARGE_DP_OFFSET.ToString()));
            }
            
            if ((localErrsum | 0xfd) == 0xff)
            {
                // A separator is added only when the builder already holds text, so the list never
                // starts with a comma.
                if (sb.Length > 0)
                    sb.Append(", ");

                sb.AppendFormat("{0}",
                    FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_FLOW_NOT_RELIABLE.ToString()));
            }
            if ((localErrsum | 0xfb) == 0xff)
            {
                if (sb.Length > 0)
                    sb.Append(", ");

                    sb.AppendFormat("{0}",
                    FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_DAMPER_NOT_RESPONDING.ToString()));
            }
            if ((localErrsum | 0xf7) == 0xff)
            {
                if (sb.Length > 0)
                    sb.Append(", ");

                sb.AppendFormat("{0}",
                    FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_POOR_FLOW_RESPONSE.ToString()));
            }
            if ((localErrsum | 0xef) == 0xff)
            {
                if (sb.Length > 0)
                    sb.Append(", ");

                sb.AppendFormat("{0}",
                    FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_INSUFFICIENT_FLOW.ToString()));
            }
            if ((localErrsum | 0xdf) == 0xff)
            {
                if (sb.Length > 0)
                    sb.Append(", ");

                sb.AppendFormat("{0}",
                    FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_EXCESSIVE_FLOW.ToString()));
            }
            if ((localErrsum | 0xbf) == 0xff)
            {
                if (sb.Length > 0)
                    sb.Append(", ");

                sb.AppendFormat("{0}",
                    FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_NOT_INCREASING_FLOW.ToString()));
            }
            if ((localErrsum | 0x7f) == 0xff)
            {
                if (sb.Length > 0)
                    sb.Append(", ");

                sb.AppendFormat("{0}",
                    FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_BOX_FLOW_TEST_ERROR_SUMMARY_EXCESSIVE_HYSTERESIS.ToString()));
            }
            
            return sb.ToString();
        }

        /// <summary>
        /// Builds the column header line. Only the first eligible device is inspected for testSteps
        /// and oneWay. If no device is eligible, testSteps stays 0 and oneWay stays false, which
        /// gives a Command column and a single 100% column.
        /// </summary>
        private string CreateHeaderTable()
        {
            StringBuilder headerBuilder = new StringBuilder();

            decimal step = 0;
            bool oneWay = false;
            int testSteps = 0;
            foreach(IFxVMADeviceData ffxDevice in _deviceData)
            {
                if (ffxDevice.ToBeTested && ffxDevice.NetStatusDuringTest == eFxVMANetworkStatus.Online)
                {
                    ReadOnlyCollection<TestSample> sampleResult = ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestSamples;
                    testSteps = ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestSteps;
                    bool startingClose = (ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.StartingMode == ActuatorStartingMode.Open);
                    oneWay = ffxDevice.IBoxFlowTestObjects[0].BoxFlowTestResult.TestParams.TestHysteresis == TestHysteresis.eOneWay;

                    break; //Finchè i Box sono dello stesso modello, nella stessa modalità di lavoro e di stesse dimensioni, non serve iterare su tutti i tipi, basta scrivere
                            // la linea di intestazione una sola volta
                }
            }

            // Only the Device heading is localized; the other headings are fixed English text.
            headerBuilder.AppendFormat("{0}\t",
                                       FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_TABLE_WORD_EXPORT_HEADER_DEVICE.ToString()));
            headerBuilder.AppendFormat("{0}\t", "Address");

            // Command is the column that two-way rows fill with Increasing or Decreasing.
            if (!oneWay)
                headerBuilder.AppendFormat("{0}\t", "Command");

            // Integer step: testSteps 3 gives 33, so the labels are 0%, 33%, 66%, 100%, and the
            // last one is forced to 100%. If testSteps is 0, including when no device is eligible,
            // step is left at 0.
            step = testSteps > 0 ? 100 / testSteps : 0;
            // The loop writes testSteps + 1 labels, matching the testSteps + 1 flow values in each
            // data row.
            for (int count = 0; count <= testSteps; count++)
            {
                if (count == testSteps)
                    headerBuilder.Append("100%\t");
                else
                    headerBuilder.AppendFormat("{0}%\t", (count * Math.Round(step, 0)));
            }

            //Questa è l'aggiunta sulla stampa delle scritte finali
            headerBuilder.AppendFormat("{0}\t",
                
                "Rated box flow");
            headerBuilder.AppendFormat("{0}",
                  "Error Summary");

            return headerBuilder.ToString();
        }
    }
}
