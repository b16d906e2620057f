/*
 * Builds a fixed lookup of XTXPConfigTabElement entries, one per pairing of a leading module set
 * (row) with an added module set (column), and lets callers find or fetch them. The constructor
 * fills indices 0 to 8 in both dimensions. LoadTabElement reads a cell directly, while GetRow and
 * GetCol scan for the cell whose module-name list equals a given list. A caller can pass the same
 * names to GetRow and GetCol and hand both results to LoadTabElement to get back that entry. The
 * array is the only state and is written only during construction.
 */
using System;

namespace JALBERIO.FX.Objects.XTXP
{
    /// <summary>
    /// Serializing this table also serializes every element in the array, which works because
    /// XTXPConfigTabElement is marked [Serializable] as well.
    /// </summary>
    [Serializable]
    public class XTXPConfigurationTable
    {
        #region Datamembers
        /// <summary>
        /// Dimension reports this value, and the searches below visit indices 0 to 8, which gives
        /// nine rows and nine columns.
        /// </summary>
        private const  byte XTXP_CONFIG_TAB_DIMENSION  = 9;
        /// <summary>
        /// The array is allocated one larger in each dimension, 10 by 10, but only indices 0 to 8
        /// are filled. Row 9 and column 9 therefore stay null, so LoadTabElement with a 9 returns
        /// null, and any index above 9 throws IndexOutOfRangeException.
        /// </summary>
        private XTXPConfigTabElement[,] aTab = new XTXPConfigTabElement[XTXP_CONFIG_TAB_DIMENSION + 1,XTXP_CONFIG_TAB_DIMENSION + 1];
        #endregion

        /// <summary>
        /// Default constructor. 
        /// This Constructor initializes and fills  okething of XTXPConfigTabElement's oject aTab members.
        /// </summary>
        public XTXPConfigurationTable()
        {
          
            // These strings become each element's Names entries. GetRow and GetCol compare against
            // them exactly, so a caller's names must match in case and spelling; "XP104C" and
            // "XP104" count as different modules.
            string strXT102 = "XP102";
            string strXT103 = "XP103";
            string strXT104 = "XP104";
            string strXT104C = "XP104C";
            string strXT105 = "XP105";
            string strXT105C = "XP105C";
            string strXT106 = "XP106";
            string strXT107 = "XP107";
            // Each values string holds four comma-separated counts that XTXPConfigTabElement reads
            // in order as AIs, AOs, DIs and DOs; for "6,2,0,0", NumAIs gives 6 and NumAOs gives 2.
            // The XP107 entries below reuse strXT106values, so XP106 and XP107 modules carry the
            // same counts.
            string strXT102values = "6,2,0,0";
            string strXT103values = "0,0,0,8";
            string strXT104values = "0,0,4,4";
            string strXT105values = "0,0,8,0";
            string strXT106values = "0,0,0,4";

            // The first argument is split by fixed position: for "0F0F08" the element's XTIOMAP
            // returns "0F", XTIOTYP returns "0F" and XTIOMOD returns "08", so every params string
            // needs at least six characters. In rows 0 to 5, column 0 holds the leading module
            // alone and columns 1 to 8 append one or two more.
            this.aTab[0,0] = new XTXPConfigTabElement("0F0F08", strXT102,  strXT102values, 0);
            this.aTab[0,1] = new XTXPConfigTabElement("FF0FF8", strXT102,  strXT102values, strXT103, strXT103values, 0);
            this.aTab[0,2] = new XTXPConfigTabElement("FF0FC8", strXT102,  strXT102values, strXT104, strXT104values, 0);
            this.aTab[0,3] = new XTXPConfigTabElement("FF0F08", strXT102,  strXT102values, strXT105, strXT105values, 0);
            this.aTab[0,4] = new XTXPConfigTabElement("3F0F38", strXT102,  strXT102values, strXT106, strXT106values, 0);
            this.aTab[0,5] = new XTXPConfigTabElement("3F0F38", strXT102,  strXT102values, strXT107, strXT106values, 0);
            this.aTab[0,6] = new XTXPConfigTabElement("FF0FF8", strXT102,  strXT102values, strXT106, strXT106values, strXT106, strXT106values, 0);
            this.aTab[0,7] = new XTXPConfigTabElement("FF0FF8", strXT102,  strXT102values, strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[0,8] = new XTXPConfigTabElement("FF0FF8", strXT102,  strXT102values, strXT106, strXT106values, strXT107, strXT106values, 0);
            // Row 1 leads with XP103 and, like row 0, carries no counters.
            this.aTab[1,0] = new XTXPConfigTabElement("0F000F", strXT103, strXT103values, 0);
            this.aTab[1,1] = new XTXPConfigTabElement("FF00FF", strXT103, strXT103values, strXT103, strXT103values, 0);
            this.aTab[1,2] = new XTXPConfigTabElement("FF0FCF", strXT103, strXT103values, strXT104, strXT104values, 0);
            this.aTab[1,3] = new XTXPConfigTabElement("FF000F", strXT103, strXT103values, strXT105,  strXT105values, 0);
            this.aTab[1,4] = new XTXPConfigTabElement("3F003F", strXT103, strXT103values, strXT106, strXT106values, 0);
            this.aTab[1,5] = new XTXPConfigTabElement("3F003F", strXT103, strXT103values, strXT107, strXT106values, 0);
            this.aTab[1,6] = new XTXPConfigTabElement("FF00FF", strXT103, strXT103values, strXT106, strXT106values, strXT106, strXT106values, 0);
            this.aTab[1,7] = new XTXPConfigTabElement("FF00FF", strXT103, strXT103values, strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[1,8] = new XTXPConfigTabElement("FF00FF", strXT103, strXT103values, strXT106, strXT106values, strXT107, strXT106values, 0);
            // Rows 2 and 3 are the only rows whose elements carry counters. Here the count is 4,
            // with XP104C leading, while column 2 appends plain XP104.
            this.aTab[2,0] = new XTXPConfigTabElement("0F000C", strXT104C,strXT104values, (byte)4);
            this.aTab[2,1] = new XTXPConfigTabElement("FF00FC", strXT104C,strXT104values,  strXT103, strXT103values, (byte)4);
            this.aTab[2,2] = new XTXPConfigTabElement("FF00CC", strXT104C,strXT104values,  strXT104, strXT104values, (byte)4);
            this.aTab[2,3] = new XTXPConfigTabElement("FF000C", strXT104C,strXT104values,  strXT105, strXT105values, (byte)4);
            this.aTab[2,4] = new XTXPConfigTabElement("3F003C", strXT104C,strXT104values,  strXT106, strXT106values, (byte)4);
            this.aTab[2,5] = new XTXPConfigTabElement("3F003C", strXT104C,strXT104values,  strXT107, strXT106values, (byte)4);
            this.aTab[2,6] = new XTXPConfigTabElement("FF00FC", strXT104C,strXT104values,  strXT106, strXT106values, strXT106, strXT106values, (byte)4);
            this.aTab[2,7] = new XTXPConfigTabElement("FF00FC", strXT104C,strXT104values,  strXT107, strXT106values, strXT107, strXT106values, (byte)4);
            this.aTab[2,8] = new XTXPConfigTabElement("FF00FC", strXT104C,strXT104values,  strXT106, strXT106values, strXT107, strXT106values, (byte)4);
            this.aTab[3,0] = new XTXPConfigTabElement("0F0000", strXT105C,strXT105values, (byte)8);
            this.aTab[3,1] = new XTXPConfigTabElement("FF00F0", strXT105C,strXT105values,  strXT103, strXT103values, (byte)8);
            this.aTab[3,2] = new XTXPConfigTabElement("FF00C0", strXT105C,strXT105values,  strXT104, strXT104values, (byte)8);
            this.aTab[3,3] = new XTXPConfigTabElement("FF0000", strXT105C,strXT105values,  strXT105, strXT105values, (byte)8);
            this.aTab[3,4] = new XTXPConfigTabElement("3F0030", strXT105C,strXT105values,  strXT106, strXT106values, (byte)8);
            this.aTab[3,5] = new XTXPConfigTabElement("3F0030", strXT105C,strXT105values,  strXT107, strXT106values, (byte)8);
            this.aTab[3,6] = new XTXPConfigTabElement("FF00F0", strXT105C,strXT105values,  strXT106, strXT106values, strXT106, strXT106values, (byte)8);
            this.aTab[3,7] = new XTXPConfigTabElement("FF00F0", strXT105C,strXT105values,  strXT107, strXT106values, strXT107, strXT106values, (byte)8);
            // Like the rest of row 3, this entry leads with XP105C and
            // carries 8 counters.
            this.aTab[3,8] = new XTXPConfigTabElement("FF00F0", strXT105C,strXT105values,  strXT106, strXT106values, strXT107, strXT106values, (byte)8);
            // Rows 4 and 5 lead with a single XP106 or XP107. Rows 6, 7 and 8 lead with two
            // modules, so their column-0 entries already hold two names, and their columns 6 to 8
            // need the four-module constructor.
            this.aTab[4,0] = new XTXPConfigTabElement("030003", strXT106,strXT106values, 0);
            this.aTab[4,1] = new XTXPConfigTabElement("F300F3", strXT106,strXT106values,  strXT103, strXT103values, 0);
            this.aTab[4,2] = new XTXPConfigTabElement("F300C3", strXT106,strXT106values,  strXT104, strXT104values, 0);
            this.aTab[4,3] = new XTXPConfigTabElement("F30003", strXT106,strXT106values,  strXT105, strXT105values, 0);
            // This name list, {XP106, XP106}, is the same as the one at [6,0]. Likewise [4,5]
            // equals [8,0], [5,5] equals [7,0], and [4,6] equals [6,4]. The searches stop at the
            // first hit in row-major order, so a lookup by these names lands on the lower row,
            // here [4,4].
            this.aTab[4,4] = new XTXPConfigTabElement("0F000F", strXT106,strXT106values,  strXT106, strXT106values, 0);
            this.aTab[4,5] = new XTXPConfigTabElement("0F000F", strXT106,strXT106values,  strXT107, strXT106values, 0);
            this.aTab[4,6] = new XTXPConfigTabElement("3F003F", strXT106,strXT106values,  strXT106, strXT106values, strXT106, strXT106values, 0);
            this.aTab[4,7] = new XTXPConfigTabElement("3F003F", strXT106,strXT106values,  strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[4,8] = new XTXPConfigTabElement("3F003F", strXT106,strXT106values,  strXT106, strXT106values, strXT107, strXT106values, 0);
            this.aTab[5,0] = new XTXPConfigTabElement("030003", strXT107,strXT106values, 0);
            this.aTab[5,1] = new XTXPConfigTabElement("F300F3", strXT107,strXT106values,  strXT103, strXT103values, 0);
            this.aTab[5,2] = new XTXPConfigTabElement("F300C3", strXT107,strXT106values,  strXT104, strXT104values, 0);
            this.aTab[5,3] = new XTXPConfigTabElement("F30003", strXT107,strXT106values,  strXT105, strXT105values, 0);
            this.aTab[5,4] = new XTXPConfigTabElement("0F000F", strXT107,strXT106values,  strXT106, strXT106values, 0);
            this.aTab[5,5] = new XTXPConfigTabElement("0F000F", strXT107,strXT106values,  strXT107, strXT106values, 0);
            this.aTab[5,6] = new XTXPConfigTabElement("3F003F", strXT107,strXT106values,  strXT106, strXT106values, strXT106, strXT106values, 0);
            this.aTab[5,7] = new XTXPConfigTabElement("3F003F", strXT107,strXT106values,  strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[5,8] = new XTXPConfigTabElement("3F003F", strXT107,strXT106values,  strXT106, strXT106values, strXT107, strXT106values, 0);
            this.aTab[6,0] = new XTXPConfigTabElement("0F000F", strXT106, strXT106values,  strXT106, strXT106values, 0);
            this.aTab[6,1] = new XTXPConfigTabElement("FF00FF", strXT106, strXT106values,  strXT106, strXT106values, strXT103, strXT103values, 0);
            this.aTab[6,2] = new XTXPConfigTabElement("FF00CF", strXT106, strXT106values,  strXT106, strXT106values, strXT104, strXT104values, 0);
            this.aTab[6,3] = new XTXPConfigTabElement("FF000F", strXT106, strXT106values,  strXT106, strXT106values, strXT105, strXT105values, 0);
            this.aTab[6,4] = new XTXPConfigTabElement("3F003F", strXT106, strXT106values,  strXT106, strXT106values, strXT106, strXT106values, 0);
            this.aTab[6,5] = new XTXPConfigTabElement("3F003F", strXT106, strXT106values,  strXT106, strXT106values, strXT107, strXT106values, 0);
            this.aTab[6,6] = new XTXPConfigTabElement("FF00FF", strXT106, strXT106values,  strXT106, strXT106values, strXT106, strXT106values, strXT106, strXT106values, 0);
            this.aTab[6,7] = new XTXPConfigTabElement("FF00FF", strXT106, strXT106values,  strXT106, strXT106values, strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[6,8] = new XTXPConfigTabElement("FF00FF", strXT106, strXT106values,  strXT106, strXT106values, strXT106, strXT106values, strXT107, strXT106values, 0);
            this.aTab[7,0] = new XTXPConfigTabElement("0F000F", strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[7,1] = new XTXPConfigTabElement("FF00FF", strXT107, strXT106values, strXT107, strXT106values, strXT103, strXT103values, 0);
            this.aTab[7,2] = new XTXPConfigTabElement("FF00CF", strXT107, strXT106values, strXT107, strXT106values, strXT104, strXT104values, 0);
            this.aTab[7,3] = new XTXPConfigTabElement("FF000F", strXT107, strXT106values, strXT107, strXT106values, strXT105, strXT105values, 0);
            this.aTab[7,4] = new XTXPConfigTabElement("3F003F", strXT107, strXT106values, strXT107, strXT106values, strXT106, strXT106values, 0);
            this.aTab[7,5] = new XTXPConfigTabElement("3F003F", strXT107, strXT106values, strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[7,6] = new XTXPConfigTabElement("FF00FF", strXT107, strXT106values, strXT107, strXT106values, strXT106, strXT106values, strXT106, strXT106values, 0);
            // Entries [7,7], [7,8] and [8,7] use "000000", so all three substring properties
            // return "00" for them.
            this.aTab[7,7] = new XTXPConfigTabElement("000000", strXT107, strXT106values, strXT107, strXT106values, strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[7,8] = new XTXPConfigTabElement("000000", strXT107, strXT106values, strXT107, strXT106values, strXT106, strXT106values, strXT107, strXT106values, 0);
            this.aTab[8,0] = new XTXPConfigTabElement("0F000F", strXT106, strXT106values, strXT107, strXT106values, 0);
            this.aTab[8,1] = new XTXPConfigTabElement("FF00FF", strXT106, strXT106values, strXT107, strXT106values, strXT103, strXT103values, 0);
            this.aTab[8,2] = new XTXPConfigTabElement("FF00CF", strXT106, strXT106values, strXT107, strXT106values, strXT104, strXT104values, 0);
            this.aTab[8,3] = new XTXPConfigTabElement("FF000F", strXT106, strXT106values, strXT107, strXT106values, strXT105, strXT105values, 0);
            this.aTab[8,4] = new XTXPConfigTabElement("3F003F", strXT106, strXT106values, strXT107, strXT106values, strXT106, strXT106values, 0);
            this.aTab[8,5] = new XTXPConfigTabElement("3F003F", strXT106, strXT106values, strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[8,6] = new XTXPConfigTabElement("FF00FF", strXT106, strXT106values, strXT107, strXT106values, strXT106, strXT106values, strXT106, strXT106values, 0);
            this.aTab[8,7] = new XTXPConfigTabElement("000000", strXT106, strXT106values, strXT107, strXT106values, strXT107, strXT106values, strXT107, strXT106values, 0);
            this.aTab[8,8] = new XTXPConfigTabElement("FF00FF", strXT106, strXT106values, strXT107, strXT106values, strXT106, strXT106values, strXT107, strXT106values, 0);
        }
		/// <summary>
		/// This method will return the value of private field XTXP_CONFIG_TAB_DIMENSION.
		/// </summary>
        public byte Dimension
        {
            // This is the number of filled indices per dimension, not the allocated length of 10.
            get { return XTXP_CONFIG_TAB_DIMENSION;}
        }
		/// <summary>
		/// This method will return the object of class XTXPConfigTabElement which will contains the configurtion parameters.
		/// </summary>
		/// <param name="x"></param>
		/// <param name="y"></param>
		/// <returns></returns>
        public XTXPConfigTabElement LoadTabElement(byte x, byte y)
        {
            // There is no range check, so x and y index the array directly: 9 yields null and any
            // value above 9 throws.
            return this.aTab[x, y];
        }
		/// <summary>
		/// This method will return the row number where the module names match with row and column index in the configuration table.
		/// </summary>
		/// <param name="names"></param>
		/// <returns></returns>
        public byte GetRow(string[] names)
        {
            // counter rises by one for each position that matches and falls by one for each
            // mismatch. It reaches names.Length only when every position matches, because one
            // mismatch in a list of n leaves the total at n-2 or less. String equality here
            // compares values, not references.
            int counter = 0;
            // The bounds 0 to 8 are written in directly rather than taken from
            // XTXP_CONFIG_TAB_DIMENSION, and they keep the scan away from the null row and column
            // 9.
            for(short i=0;i<=8;i++)
                for(short j=0;j<=8;j++)
                {
                    // Cells with a different number of modules are skipped and counter stays 0.
                    // With an empty names array, counter already equals names.Length at the first
                    // cell, so the method returns 0. A null names array throws
                    // NullReferenceException.
                    if(names.Length==this.aTab[i,j].Names.Length)
                        for(int k=0;k<=names.Length-1;k++)
                            if(names[k] == this.aTab[i,j].Names[k])
                                counter = counter + 1;
                            else
                                counter = counter -1;
                    // For example, names {"XP103","XP104"} fails on every row-0 cell because those
                    // lead with XP102. At [1,1] one hit and one miss leave counter at 0, and at
                    // [1,2] counter reaches 2, so GetRow returns 1.
                    if (counter == names.Length)
                        return (byte)i;
                    // The reset keeps a partial tally from one cell from carrying into the next
                    // cell.
                    counter = 0;
                }
            // 0 is also the result when nothing matches, so a caller cannot tell "not found" apart
            // from a real match in row 0.
            return 0;
            
        }
		/// <summary>
		/// This method will return the cloumn number where the module names match with row and column index in the configuration table.
		/// </summary>
		/// <param name="names"></param>
		/// <returns></returns>
        public byte GetCol(string[] names)
        {
            // This runs the same search as GetRow but returns the column. Both methods must keep
            // the same scan order and matching rule so that their results point to the same cell.
            int counter = 0;
            for(short i=0;i<=8;i++)
                for(short j=0;j<=8;j++)
                {
                    if(names.Length==this.aTab[i,j].Names.Length)
                        for(int k=0;k<=names.Length-1;k++)
                            if(names[k] == this.aTab[i,j].Names[k])
                                counter = counter + 1;
                            else
                                counter = counter -1;
                    // With the same example, {"XP103","XP104"} first matches at [1,2], so GetCol
                    // returns 2.
                    if (counter == names.Length)
                        return (byte)j;
                    counter = 0;
                }
            // As in GetRow, a failed search falls back to 0, which LoadTabElement accepts as a
            // valid column.
            return 0;
            
        }
    }
}
