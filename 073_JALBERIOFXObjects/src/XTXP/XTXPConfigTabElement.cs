using System;
namespace JALBERIO.FX.Objects.XTXP
{
    [Serializable]
    public class XTXPConfigTabElement
    {
       
        #region Private Vaiable
		/// <summary>
		/// Counter count for this table entry; it is copied into the object and enters both the CDB
		/// length and the output offset.
		/// </summary>
		byte mbtNumCounters;
		/// <summary>
		/// Six characters read as three two-character fields by XTIOMAP, XTIOTYP and XTIOMOD, so it
		/// must be at least six characters long or those getters throw.
		/// </summary>
		string msParams;
        /// <summary>
        /// One "AI,AO,DI,DO" string per module, in the same order as aNames, so index i of both
        /// arrays describes the same module.
        /// </summary>
        string[] aIOs;
        string[] aNames;
        #endregion
        /// <summary>
        /// Its constructor will set class datamember fields. 
        /// </summary>
        /// <param name="params"></param>
        /// <param name="mod1Name"></param>
        /// <param name="mod1ios"></param>
        /// <param name="nc"></param>
        public XTXPConfigTabElement( string @params, 
                                     string mod1Name, 
                                     string mod1ios,
                                     byte nc)
        {

            // The params string is stored as given and only sliced later, so a short string fails
            // at read time, not here.
            this.msParams = @params;
            this.aNames = new string[1];
            this.aIOs = new string[1];
            this.aNames[0] = mod1Name;
            this.aIOs[0] = mod1ios;
            // The array length fixed by the chosen constructor becomes NumberOfModules, so pick
            // the overload that matches the real module count.
            this.mbtNumCounters  = nc;
        }
        /// <summary>
        /// Its constructor will set class datamember fields.
        /// </summary>
        /// <param name="params"></param>
        /// <param name="mod1Name"></param>
        /// <param name="mod1ios"></param>
        /// <param name="mod2Name"></param>
        /// <param name="mod2ios"></param>
        /// <param name="nc"></param>
        public XTXPConfigTabElement( string @params, 
                                     string mod1Name,
                                     string mod1ios, 
                                     string mod2Name, 
                                     string mod2ios, 
                                     byte nc) 
        {
            this.msParams = @params;
            this.aNames = new string[2];
            this.aIOs = new string[2];
            this.aNames[0] = mod1Name;
            this.aIOs[0] = mod1ios;
            this.aNames[1] = mod2Name;
            this.aIOs[1] = mod2ios;
            this.mbtNumCounters  = nc;
        }
        /// <summary>
        /// Its constructor will set class datamember fields.
        /// </summary>
        /// <param name="params"></param>
        /// <param name="mod1Name"></param>
        /// <param name="mod1ios"></param>
        /// <param name="mod2Name"></param>
        /// <param name="mod2ios"></param>
        /// <param name="mod3Name"></param>
        /// <param name="mod3ios"></param>
        /// <param name="nc"></param>
        public XTXPConfigTabElement( string @params, 
                                     string mod1Name, 
                                     string mod1ios, 
                                     string mod2Name, 
                                     string mod2ios, 
                                     string mod3Name, 
                                     string mod3ios, 
                                     byte nc)
        {

            this.msParams = @params;
            this.aNames   = new string[3];
            this.aIOs     = new string[3];
            this.aNames[0] = mod1Name;
            this.aIOs[0] = mod1ios;
            this.aNames[1] = mod2Name;
            this.aIOs[1] = mod2ios;
            this.aNames[2] = mod3Name;
            this.aIOs[2] = mod3ios;
            this.mbtNumCounters = nc;
        } 
        /// <summary>
        /// Its constructor will set class datamember fields.
        /// </summary>
        /// <param name="params"></param>
        /// <param name="mod1Name"></param>
        /// <param name="mod1ios"></param>
        /// <param name="mod2Name"></param>
        /// <param name="mod2ios"></param>
        /// <param name="mod3Name"></param>
        /// <param name="mod3ios"></param>
        /// <param name="mod4Name"></param>
        /// <param name="mod4ios"></param>
        /// <param name="nc"></param>
        public XTXPConfigTabElement( string @params, 
                                     string mod1Name,
                                     string mod1ios, 
                                     string mod2Name,
                                     string mod2ios, 
                                     string mod3Name,
                                     string mod3ios, 
                                     string mod4Name, 
                                     string mod4ios, 
                                     byte nc)
        {
            this.msParams = @params;
            this.aNames   = new string[4];
            this.aIOs     = new string[4];
            this.aNames[0] = mod1Name;
            this.aIOs[0] = mod1ios;
            this.aNames[1] = mod2Name;
            this.aIOs[1] = mod2ios;
            this.aNames[2] = mod3Name;
            this.aIOs[2] = mod3ios;
            this.aNames[3] = mod4Name;
            this.aIOs[3] = mod4ios;
            this.mbtNumCounters = nc;
        }

        /// <summary>
        /// It is a property which returns the value of datamember aIOs.
        /// </summary>
        public string[] IOs
        {
            get
            {
                return aIOs;
            }
        }
        /// <summary>
        /// It is a property which returns the value of datamember aNames.
        /// </summary>
        public string[]Names
        {
            get { return aNames; }
        }
        /// <summary>
        /// Method for getting substring from mspram string
        /// </summary>
        public string XTIOMAP
        {
            // Characters 0 and 1, for example "0F" from "0F0F08".
            get { return msParams.Substring(0, 2); }
        }
        /// <summary>
        /// Method for getting substring from msparams string.
        /// </summary>
        public string XTIOTYP
        {
            // Characters 2 and 3, for example "0F" from "0F0F08".
            get { return msParams.Substring(2, 2); }
        }
        /// <summary>
        /// Method for getting substring from msparams string.
        /// </summary>
        public string XTIOMOD
        {
            // Characters 4 and 5, for example "08" from "0F0F08".
            get { return msParams.Substring(4, 2); }
        }
        /// <summary>
        /// Method to gets numbers of AI's from string.
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        public byte NumAIs(string str)
        {
            // The string is read by position, AI first: "6,2,0,0" gives 6 here. A missing field
            // throws IndexOutOfRangeException, and a value above 255 throws OverflowException from
            // Convert.ToByte.
            string[] i = str.Split(new Char [] {','});
            return System.Convert.ToByte(i[0]);
        }
        /// <summary>
        /// Method to gets numbers of AO's from string.
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        public byte NumAOs(string str)
        {
            string[] i = str.Split(new Char [] {','});
            // This is the second field, so "6,2,0,0" gives 2.
            return System.Convert.ToByte(i[1]);
        }
        /// <summary>
        /// Method to gets numbers of DI's from string.
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        public byte NumDIs(string str)
        {
            string[] i = str.Split(new Char [] {','});
            // This is the third field, so "0,0,4,4" gives 4.
            return System.Convert.ToByte(i[2]);
        }
        /// <summary>
        /// Method to gets numbers of DO's from string.
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        public byte NumDOs(string str)
        {
            string[] i = str.Split(new Char [] {','});
            // This is the fourth field, so "0,0,0,8" gives 8. The string must have at least four
            // comma-separated parts.
            return System.Convert.ToByte(i[3]);
        }
        /// <summary>
        /// Method for getting value of pivate Member mbtNumCounter.
        /// </summary>
        public byte NumberOfCounters
        {
            get { return this.mbtNumCounters;}
        }
        /// <summary>
        /// Method for getting value of pivate Member MaNames.
        /// </summary>
        public byte NumberOfModules
        {
            // This is the number of modules passed to the constructor, from 1 to 4. It is never
            // zero, because every constructor takes at least one module.
            get { return (byte)this.aNames.Length;}
        }
       
    }
}
