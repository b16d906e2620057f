/*
 * Exposes unit handling to COM. A client sets SNVT_File, which stores the SNVTTypeBuilder that
 * GetInstance returns for that file, and pGetMesurementSystem maps a measure-system name to
 * MeasureSystem.
 */
using System;
using System.Runtime.InteropServices;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Interop
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class UnitsManager
    {
        /// <summary>
        /// Stays null until SNVT_File is assigned; the property has no getter.
        /// </summary>
        private SNVTTypeBuilder typeBuilder = null;
        [ComVisible(true)]
        public string SNVT_File
        {
            set
            {
                typeBuilder = SNVTTypeBuilder.GetInstance(value);
            }
        }
        private MeasureSystem pGetMesurementSystem(string measureSystem)
        {
            MeasureSystem result =  MeasureSystem.SI;
            // Matching is case-sensitive: "SI" and "US" map directly, while "si", null or anything
            // else throws.
            switch (measureSystem)
            {
                case "SI":
                    result = MeasureSystem.SI;
                    break;
                case "US":
                    result = MeasureSystem.US;
                    break;
                default:
                    throw new InvalidOperationException("The param 'measureSystem' can assume the values 'SI' or 'US'");
            }
            return result;
        }
    }
}
