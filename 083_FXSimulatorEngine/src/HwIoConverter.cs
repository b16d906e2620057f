/*
 * Converts a simulated signal value into the two-byte raw reading a hardware input would give.
 * ValueToRaw splits an analog type's firmware id into a base kind and a variant and passes
 * calibration storage for the base kind to the device API. It then either applies a fixed offset
 * and gain (the XTXP path) or scales voltages between calibration words and maps temperatures to
 * resistance through the polynomial tables. Digital values are written as their state number, and
 * unsupported kinds yield null.
 */
using System;

using JALBERIO.FX;
using JALBERIO.Common.Types;
using JALBERIO.Common.Types.Signals;

namespace FXSimulatorEngine
{
    public class HwIoConverter
    {
        /// <summary>
        /// In firmware ids the low five bits give the base kind and the top three bits a variant,
        /// so 8, 40, 72 and 104 are the NI1000 family with variants 0 to 3.
        /// </summary>
        private enum peSetup : byte
        {
            CONV_NULL = 0,
            VOLT_V10 = 1,
            VOLT_SQRT = 32,
            VOLT_V10_SQRT = 33,
            VOLT_SUPP = 64,
            VOLT_V10_SUPP = 65,
            VOLT_V2 = 2,
            VOLT_V2_SQRT = 34,
            VOLT_V2_SUPP = 66,
            VOLT_A20 = 3,
            VOLT_A20_SQRT = 35,
            VOLT_A20_SUPP = 67,
            VOLT_DELTAP = 4,
            RES_2W_EUR = 5,
            RES_2W_US = 37,
            SENS_A99 = 6,
            SENS_NTC_2K2 = 7,
            SENS_NTC_10K = 39,
            SENS_NI1000 = 8,
            SENS_NI1000E = 40,
            SENS_NI1000LG = 72,
            SENS_NI1000DIN = 104,
            SENS_PT1000 = 9,
            SENS_RATIOMETRIC = 10,
            SENS_ROOM_SETPT = 11,
            SENS_ROOM_SETPT_US = 43
        }
        /// <summary>
        /// Indexed by base kind, this gives the first polynomial row, and the variant is added to
        /// it: NI1000 (8) starts at row 5, so variant 3 uses row 8, while PT1000 (9) uses row 9
        /// and, below zero, row 10.
        /// </summary>
        private static byte[] aiPoliCoeffOffs = new byte[] { 0, 0, 0, 0, 0, 0, 2, 3, 5, 9, 1, 2 };
        /// <summary>
        /// Multiplies the resistance taken from the shared NTC curve when the full firmware id is
        /// 39.
        /// </summary>
        private const double R2252_to_R10k_Coeff = 4.440497335701599;
        /// <summary>
        /// Each row lists coefficients from the constant term upward, giving resistance for a
        /// temperature. Rows 0 and 1 are empty, and rows 3 and 4 are identical.
        /// </summary>
        private static float[][] aiPoliCoeff = new float[][] {
			new float[0],
			new float[0],
			new float[] {855.08386f,     6.7609296f,      0.01752923f,     -3.8919243e-6f,   -4.725682e-9f,   1.6731005e-12f,    1.0148082e-15f }, // SENS_A99
			new float[] {7350.59f,     -375.2379f,      10.767331f,     -0.22643363f,      0.0038339356f,    -5.606283e-5f,     7.7498777e-7f,    -1.0208768e-8f,      1.1224761e-10f     ,-8.889587e-13f,     4.547114e-15f,     -1.3274263e-17f,      1.6724926e-20f }, // SENS_NTC_2K2
			new float[] {7350.59f,     -375.2379f,      10.767331f,     -0.22643363f,      0.0038339356f,    -5.606283e-5f,     7.7498777e-7f,    -1.0208768e-8f,      1.1224761e-10f     ,-8.889587e-13f,     4.547114e-15f,     -1.3274263e-17f,      1.6724926e-20f }, // SENS_NTC_10K
			new float[] {891.0551f,      5.0331635f,      0.005899199f,    6.3376733e-6f,    -3.3814698e-9f, -4.9903432e-11f,   -1.7660659e-13f, -3.439358e-16f,  -1.3674563e-18f,     1.0814625e-20f }, // SENS_NI1000
			new float[] {891.5585f,      5.2593017f,      -0.018974736f,   0.001043004f,     -1.838291e-5f,     1.7987742e-7f,  -1.0667496e-9f,   3.8235474e-12f,  -7.568044e-15f,     6.3047384e-18f }, // SENS_NI1000E

			new float[] {1000.00006f,            4.427069f,     0.0051700715f,   5.5005053e-6f,     1.7442368e-9f,    1.2923919e-11f,  -4.5500653e-13f, 3.2192567e-15f,   -7.270985e-18f }, // SENS_NI1000LG
			new float[] {1000,                   5.485f,        6.65E-3f,              0,                  2.805E-8f }, // SENS_NI1000DIN
            new float[] {1000,                   3.90802f,      -0.000580195f                                                   }, // SENS_PT1000, T > 0
            new float[] {1000,                   3.90802f,      -0.000580195f,    -4.2735E-9f                                   }  // SENS_PT1000, T <= 0
        };

        #region Public Methods
        /// <summary>
        /// Sums coefficient[i] * T^i over the row, so an empty row gives 0. For row 9 and T = 100
        /// the sum is 1000 + 390.802 - 5.80195 = 1385.00005.
        /// </summary>
        static double t2r(byte btPolyRow, double T)
        {


            double resol=0;
            for (int i = 0; i < aiPoliCoeff[btPolyRow].GetLength(0); i++)
            {
                resol += aiPoliCoeff[btPolyRow][i] * Math.Pow(T, i);
            }
            return resol;
        }

        /// <summary>
        /// For analog types val must be a NumericValue, and for digital types an EnumValue, or the
        /// casts throw.
        /// </summary>
        public static byte[] ValueToRaw(IType type, Value val,bool isXTXP)
        {
            AnalogType atp = type as AnalogType;

            if (atp != null)
            {

                byte SignalType = (byte)((JALBERIO.Common.Signals.SignalType)atp).FwID;
                // The top three bits become the variant hInd, and SignalType keeps only the base
                // kind, so id 39 gives hInd 1 and base 7.
                byte hInd = (byte)((SignalType & 0xE0) >> 5);
                SignalType &= 0x1F;


                ushort[] Calibs = new ushort[3];
                // Only the non-XTXP conversions read Calibs.
                PI_CoreDeviceAPI.OE_GetCalibrations2(SignalType, Calibs);
                
                if(isXTXP)
                {
                    float gain = 50f; // xtxp gains are scaled /50 so far
                    NumericValue nv = (NumericValue)val;
                    float fDat = (float)nv.InternalValue;
                    float fOffs;
                    float fMaxVal;
                    // Only the NI1000 base kind is switched on its full id, so its variants get
                    // their own offsets. Every other kind uses the base kind alone.
                    switch (SignalType == (byte)peSetup.SENS_NI1000 ? (peSetup)(SignalType | (hInd << 5)) : (peSetup)SignalType)
                    {
                        case peSetup.VOLT_V10:
                        case peSetup.VOLT_V10_SUPP:
                        case peSetup.VOLT_V2:
                        case peSetup.VOLT_V2_SUPP:
                        case peSetup.VOLT_V10_SQRT:
                        case peSetup.VOLT_V2_SQRT:
                            gain = 1000f;
                            fOffs = 0f;
                            fMaxVal = 0f;
                            break;

                        case peSetup.SENS_NI1000:     // 1000 ohm Ni temperature sensor
                            fOffs = -40.0f;
                            fMaxVal = 1000.0f;
                            break;

                        case peSetup.SENS_NI1000E:     // 1000 ohm Ni temperature sensor
                            fOffs = 20.0f;
                            fMaxVal = 4000.0f;
                            break;

                        case peSetup.SENS_A99:
                            fOffs = -50.0f;
                            fMaxVal = 500.0f;
                            break;

                        case peSetup.SENS_PT1000:
                            fOffs = -50.0f;
                            fMaxVal = 500.0f;
                            break;

                        case peSetup.SENS_NI1000LG:
                            fOffs = -50.0f;
                            fMaxVal = 500.0f;
                            break;

                        case peSetup.SENS_NI1000DIN:
                            fOffs = -60.0f;
                            fMaxVal = 0.0f;
                            break;

                        default:
                            return null;
                    }
                    // NI1000 at 20 gives (20 + 40) * 50 + 1000 = 4000, and a voltage of 5.0 gives
                    // 5000. Convert.ToInt16 rounds to nearest and throws OverflowException outside
                    // the Int16 range.
                    Int16 iHwval = Convert.ToInt16((fDat-fOffs)*gain+fMaxVal);
                    return BitConverter.GetBytes(iHwval);                    
                }
                else
                {

                    NumericValue nv = (NumericValue)val;
                    float fDat = (float)nv.InternalValue;

                    switch ((peSetup)SignalType)
                    {
                        case peSetup.VOLT_V10:
                        case peSetup.VOLT_V10_SUPP:
                        case peSetup.VOLT_V2:
                        case peSetup.VOLT_V2_SUPP:
                        case peSetup.VOLT_A20:
                        case peSetup.VOLT_A20_SUPP:
                        case peSetup.SENS_RATIOMETRIC:
                        case peSetup.VOLT_V10_SQRT:
                        case peSetup.VOLT_V2_SQRT:
                        case peSetup.VOLT_A20_SQRT:
                            // With Max 10, value 5 and calibrations 100 and 900, the result is 0.5
                            // * 800 + 100 = 500.
                            fDat = (float)(fDat / atp.Max);
                            Int16 iVal = Convert.ToInt16(fDat * (Calibs[1] - Calibs[0]) + Calibs[0]);
                            return BitConverter.GetBytes(iVal);
                        case peSetup.SENS_NI1000:     // 1000 ohm Ni temperature sensor
                        case peSetup.RES_2W_EUR:
                        case peSetup.RES_2W_US:
                        case peSetup.SENS_NTC_10K:
                        case peSetup.SENS_PT1000:
                        case peSetup.SENS_NI1000E:     // 1000 ohm Ni temperature sensor
                        case peSetup.SENS_A99:
                        case peSetup.SENS_NTC_2K2:
                        case peSetup.SENS_NI1000LG:     
                        case peSetup.SENS_NI1000DIN:    
                            // The resistance kinds start at the empty rows 0 and 1, so their poly
                            // is 0.
                            byte CorType = (byte)(aiPoliCoeffOffs[SignalType] + hInd);
                            double poly;
                            // The next row adds a cubic term. NaN also takes it, because the test
                            // is written as not greater than zero.
                            if ((peSetup)SignalType == peSetup.SENS_PT1000 && !(fDat > 0f))
                                poly = t2r((byte)(CorType + 1), fDat);
                            else
                                poly = t2r(CorType, fDat);
                            // Checks the full id rather than the base kind, so only the 10K
                            // variant is rescaled from the curve it shares with the 2.2K sensor.
                            if (((JALBERIO.Common.Signals.SignalType)atp).FwID == 39) //SENS_NTC_10K
                                poly *= R2252_to_R10k_Coeff;
                            // Calibs[1] * Calibs[2] / 10 is integer arithmetic, so that division
                            // truncates before the subtraction.
                            Int16 Rin = Convert.ToInt16(((Calibs[0] * poly) - ((Calibs[1] * Calibs[2]) / 10)) / (Calibs[1] + poly));//correzioni
                            return BitConverter.GetBytes(Rin);

                        case peSetup.CONV_NULL:
                        case peSetup.VOLT_DELTAP:     // analog sensor A/D IN, 0..1600 Pa
                        default:
                            break;
                        case peSetup.SENS_ROOM_SETPT:
                        case peSetup.SENS_ROOM_SETPT_US:
                            {             
                                // With C0 = 100, C1 = 900 and value -0.5, the result is (4800 -
                                // 900 + 900) / 8 = 600.
                                Int16 volt = Convert.ToInt16(((-12f* fDat * (Calibs[1] - Calibs[0]) - 9 * Calibs[0] + Calibs[1]) / 8f));
                                return BitConverter.GetBytes(volt);
                            }
                    }

                    return null;



                }



            }
            else
            {
                DigitalType dtp = type as DigitalType;

                if (dtp != null)
                {
                    // The state's Value is cast to Int16 and written as two bytes in the machine's
                    // byte order.
                    Int16 Dgitin = (Int16)(((EnumValue)val).ToState().Value);
                    return BitConverter.GetBytes(Dgitin);
                }
            }

            return null;

        }
        #endregion

    }
}
