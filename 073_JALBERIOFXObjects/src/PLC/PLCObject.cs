/*
 * Defines a PLC application object that writes its program and variable definitions as text files.
 * The .src file holds the stored source, decoded from hex ASCII. The .var file assigns addresses
 * to input bits, CDB outputs and internal variables. By default both files go to a "Simulator PLC"
 * folder next to the running assembly, and that folder is emptied whenever a PLCObject is
 * constructed. Internal variables and input default values are loaded through internal methods and
 * read back when the files and values are produced.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Drawing;

using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application.ConfiguarableMethod;
using System.Reflection;
using JALBERIO.FX.Common;
using JALBERIO.Common.Resources;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Objects.PLC
{
    /// <summary>
    /// Lists the PLC instruction mnemonics and the separators used when text is written.
    /// </summary>
    internal class Constants
    {
        public const string PLC_INSTR_NOP = "NOP";
        public const string PLC_INSTR_NOT = "NOT";
        public const string PLC_INSTR_LOAD = "LOAD";
        public const string PLC_INSTR_LOAD_NOT = "LOAD_NOT";
        public const string PLC_INSTR_OR_NOT = "OR_NOT";
        public const string PLC_INSTR_AND_NOT = "AND_NOT";
        public const string PLC_INSTR_GETC = "GETC";
        public const string PLC_INSTR_GETD = "GETD";
        public const string PLC_INSTR_PUTD = "PUTD";
        public const string PLC_INSTR_END = "END";
        public const string PLC_INSTR_AND = "AND";
        public const string PLC_INSTR_ANDB = "ANDB";
        public const string PLC_INSTR_OR = "OR";
        public const string PLC_INSTR_ORB = "ORB";
        public const string PLC_INSTR_JUMP_TRUE = "JMPT";

        public const string NEW_LINE = "\n\r";
        public const char TAB = '\t';
    }

    [Serializable]
    public class PLCObject : NativeObject, IPLCObject, ICFMPlcExtension, IMemoryVariableObject
    {
        private const int DIM_CDB_PLC_CDB_SIZE = 2;
        private const int DIM_CDB_PLC_DDB_SIZE = 2;
        private const int DIM_CDB_PLC_HEADER = 7;
        private const byte MAX_ADDRESS = 255;
        private const string DEFL_EXT_VAR = "#defl";
        private const string DEFM_EXT_VAR = "#defm";
        private const string DEFC = "#defc";
        private const string DEFI = "#defi";
        private const string DEFB = "#defb";
        /// <summary>
        /// Column that every definition is padded to before its address is appended, so addresses
        /// line up in the .var file.
        /// </summary>
        private const int START_VAR_CHAR = 45;

        private ePLCType m_ePLCType;
        private List<IPLCInternalVariable> moPLCIntVars;
        private string m_SrcCode;
        /// <summary>
        /// Each input's default value is kept only once: AddDefaultInputValue keeps the first value
        /// and ignores later ones for the same input.
        /// </summary>
        private Dictionary<IInput, IValue> _defaultValues;

        protected string m_defaultPath;

        public PLCObject(ePLCType PLCType, string name, string description, string swID, string category, short fwID)
            :this(PLCType, name, description, null, swID, category, fwID)
        {
        }

        public PLCObject(ePLCType PLCType, string name, string description, Icon icon, string swID, string category, short fwID)
            :this(PLCType, name, description, icon, swID, category, null, fwID)
        {
        }

        public PLCObject(ePLCType PLCType, string Name, string Description, Icon Icon, string SwID, string Category, IFwDimension FwDimension, short FwID)
            :base(Name, Description, Icon, SwID, Category, FwDimension, FwID)
        {
            m_ePLCType = PLCType;
            // Computing the default path has a side effect: it deletes every file already in the
            // simulator folder, or creates the folder if it is missing.
            m_defaultPath = pGetPLCPath();
            _defaultValues = new Dictionary<IInput, IValue>();
        }

        /// <summary>
        /// PLC Type
        /// </summary>
        public ePLCType PLCType
        {
            get { return this.m_ePLCType; }
        }

        public List<IPLCInternalVariable> PLCIntVars
        {
            get { return moPLCIntVars; }
        }

        public string SourceCode
        {
            get { return m_SrcCode; }
            set { m_SrcCode = value; }
        }

        public string CreateSourceFile()
        {
            return CreateSourceFile(m_defaultPath);
        }

        public string CreateSourceFile(string filePath)
        {
            string finalObject = GetSourceFile();

            StreamWriter oFile;
            string sAbsolutePath;
            // File names come from the object key, with backslashes turned into dashes and forward
            // slashes into underscores. For example, key "A\B/C" gives "A-B_C.src".
            string sKeyReplaced = Key.Replace("\\", "-").Replace("/", "_");

            sAbsolutePath = Path.Combine(filePath, sKeyReplaced + ".src");
            oFile = new StreamWriter(sAbsolutePath);
            oFile.Write(finalObject);
            oFile.Close();

            return sAbsolutePath;
        }

        public string CreateVarFile()
        {
            return CreateVarFile(m_defaultPath);
        }

        /// <summary>
        /// Writes variable definitions: inputs get addresses counting down from 255, CDB outputs
        /// are addressed by their position in the list, and internal variables continue after the
        /// last CDB output address.
        /// </summary>
        public string CreateVarFile(string filePath)
        {
            PLCInput oPLCInp;
            string sbyteString;
            byte[] byteArray = new byte[1];
            string result_string;
            int nvarBitCounter = 0;
            PLCOutput oPLCOut;

            StreamWriter oFile;
            string sAbsolutePath;
            
            int nCounterAddress = 0;
            bool bAddressUsed = false;
            bool bIntConst = false;
            string sKeyReplaced = Key.Replace("\\", "-").Replace("/", "_");

            sAbsolutePath = Path.Combine(filePath, sKeyReplaced + ".var");
            oFile = new StreamWriter(sAbsolutePath);
            try
            {

                //PLC Inputs:
                for (int inCounLoop = Inputs.Count - 1; inCounLoop >= 0; inCounLoop--)
                {
                
                    // Inputs are walked from last to first, so the last input gets address 255,
                    // the one before it 254, and so on. For example, with three typed inputs,
                    // indexes 2, 1 and 0 get 255, 254 and 253. An input with a null Type writes
                    // nothing.
                    oPLCInp = (PLCInput)Inputs[inCounLoop];
                    if (oPLCInp.Type != null)
                    {
                        byteArray[0] = (byte)(MAX_ADDRESS - (byte)nCounterAddress);
                        result_string = BaseConverter.ByteToHex(byteArray);
                        nvarBitCounter = 0;
                        bAddressUsed = true;

                        // Each bit's suffix is its position in the input's bit list, and input bit
                        // names are upper-cased. A null bit writes no line but still uses up its
                        // position, so bits [A, null, B] become .0 and .2.
                        foreach (IPLCBit oInputBit in oPLCInp.Bits)
                        {
                            PLCBit oBit = (PLCBit)oInputBit;
                            if (oBit != null)
                            {
                                sbyteString = NormalizeLineLength(DEFL_EXT_VAR + Constants.TAB + oBit.Name.ToUpper(), START_VAR_CHAR);
                                sbyteString = sbyteString + result_string + "." + nvarBitCounter + Constants.TAB + Constants.TAB + ";";
                                oFile.WriteLine(sbyteString);

                            }
                            nvarBitCounter += 1;
                        }
                    }

                    if (bAddressUsed)
                    {
                        nCounterAddress++;
                    }
                }

                byteArray[0] = 0;

                //PLC Internal INTS:
                for (int intCounLoop = 0; intCounLoop <= Outputs.Count - 1; intCounLoop++)
                {
                    oPLCOut = (PLCOutput)Outputs[intCounLoop];

                    // Espacio solo para outputs CDB
                    if (oPLCOut.ConnectionType != ePLCConnectionType.DDB && oPLCOut.Type != null)
                    {
                        // A CDB output's address is its index in the whole Outputs list, so DDB
                        // outputs leave gaps. For example, outputs [CDB o0, DDB o1, CDB o2] give
                        // o0 address 0 and o2 address 2. The output's own line is followed by one
                        // line per bit, numbered like input bits but without upper-casing.
                        byteArray[0] = (byte)intCounLoop;
                        result_string = BaseConverter.ByteToHex(byteArray, 1);

                        sbyteString = NormalizeLineLength(DEFM_EXT_VAR + Constants.TAB + oPLCOut.Name, START_VAR_CHAR);
                        sbyteString = sbyteString + result_string + Constants.TAB + Constants.TAB + ";";
                        oFile.WriteLine(sbyteString);

                        nvarBitCounter = 0;
                        if (oPLCOut.Bits != null)
                        {
                            foreach (IPLCBit oOutputBit in oPLCOut.Bits)
                            {
                                PLCBit oBit1 = (PLCBit)oOutputBit;
                                if (oBit1 != null)
                                {
                                    sbyteString = NormalizeLineLength(DEFL_EXT_VAR + Constants.TAB + oBit1.Name, START_VAR_CHAR);
                                    sbyteString = sbyteString + result_string + "." + nvarBitCounter + Constants.TAB + Constants.TAB + ";";
                                    oFile.WriteLine(sbyteString);

                                }
                                nvarBitCounter += 1;
                            }
                        }
                    }
                }

                //PLC Internal Variables:
                bIntConst = false;
                // Internal variables start one past the last CDB output address placed in the byte
                // buffer, or at 1 when there is no CDB output.
                nCounterAddress = byteArray[0] + 1;

                if (moPLCIntVars != null)
                {
                    foreach (PLCIntVar oIntVar in moPLCIntVars)
                    {
                        switch (oIntVar.IntVarType)
                        {
                            // A constant writes its value in base 16 instead of an address. It
                            // does not use up an address, because bIntConst stops the counter from
                            // advancing.
                            case eIntVarType.Int_Constant:
                                bIntConst = true;
                                sbyteString = NormalizeLineLength(DEFC + Constants.TAB + oIntVar.Name,START_VAR_CHAR);
                                sbyteString = sbyteString + BaseConverter.DecimalToBase((Int64)(((PLCIntConstVar)oIntVar).Value), 16)
                                                            + Constants.TAB + Constants.TAB + ";"; 
                                oFile.WriteLine(sbyteString);
                                break;
                        
                            case eIntVarType.Int_Byte:
                                byteArray[0] = (byte)nCounterAddress;
                                result_string = BaseConverter.ByteToHex(byteArray, 1);
                            
                                sbyteString = NormalizeLineLength(DEFI + Constants.TAB + oIntVar.Name,START_VAR_CHAR);
                                sbyteString = sbyteString + result_string + "."+ 0 + Constants.TAB + Constants.TAB + ";";
                                oFile.WriteLine(sbyteString);                            
                                break;

                            case eIntVarType.Int_Bitfield:
                                byteArray[0] = (byte)nCounterAddress;
                                result_string = BaseConverter.ByteToHex(byteArray, 1);

                                sbyteString = NormalizeLineLength(DEFC + Constants.TAB + oIntVar.Name,START_VAR_CHAR);
                                sbyteString = sbyteString + result_string + Constants.TAB + Constants.TAB + ";";
                                oFile.WriteLine(sbyteString);

                                nvarBitCounter = 0;
                                foreach (IPLCBit oInputBit in ((PLCIntBitfieldVar)oIntVar).Bits)
                                {
                                    PLCBit oBit = (PLCBit)oInputBit;
                                    if (oBit != null)
                                    {
                                        sbyteString = NormalizeLineLength(DEFI + Constants.TAB + oBit.Name, START_VAR_CHAR);
                                        sbyteString = sbyteString + result_string + "." + nvarBitCounter + Constants.TAB + Constants.TAB + ";";
                                        oFile.WriteLine(sbyteString);

                                    }
                                    nvarBitCounter += 1;
                                }


                                break;

                            case eIntVarType.Int_Bit:
                                byteArray[0] = (byte)nCounterAddress;
                                result_string = BaseConverter.ByteToHex(byteArray, 1);

                                sbyteString = NormalizeLineLength(DEFB + Constants.TAB + oIntVar.Name,START_VAR_CHAR);
                                sbyteString = sbyteString + result_string + Constants.TAB + Constants.TAB + ";";
                                oFile.WriteLine(sbyteString);
                                break;

                        }

                        // Evaluar constantes
                        if (bIntConst==false)
                        {
                            // Every kind of variable other than a constant uses up one address.
                            // For example, starting at 3, the list [constant K, byte X, bit Y]
                            // gives X address 3 and Y address 4.
                            nCounterAddress += 1;    
                        }
                        bIntConst = false;
                    
                    }

                }
            }
            finally
            {
                // The writer is closed in finally, so the file is released even when a cast or
                // conversion throws partway through.
                oFile.Close();
            }
            return sAbsolutePath;
        }

        /// <summary>
        /// Returns null for an input that has no registered default value.
        /// </summary>
        public IValue GetInputDefaultvalue(IInput oInput)
        {
            IValue oDefaultValue = null;
            _defaultValues.TryGetValue(oInput, out oDefaultValue);
            return oDefaultValue;
        }

        internal void AddDefaultInputValue(IInput oInput, IValue oValue)
        {
            if (!_defaultValues.ContainsKey(oInput))
            {
                _defaultValues.Add(oInput, oValue);
            }
        }

        internal void LoadIntVars(List<IPLCInternalVariable> oPLCIntVars)
        {
            moPLCIntVars = oPLCIntVars;
        }

        #region "IPLCObject Members"

        public eOptimizedCode Optimized
        {
            get
            {
                return eOptimizedCode.Not_Optimized; //optimizar aun no tiene implementacion, entonces pongo siempre non optimized
            }
        }

        #endregion "IPLCObject Members"

        #region "Source Code Methods"

        /// <summary>
        /// Returns a fixed text when no source code is set. Otherwise the stored source is decoded
        /// from hex ASCII.
        /// </summary>
        public virtual string GetSourceFile()
        {
            string finalObject;
            if (String.IsNullOrEmpty(m_SrcCode))
            {
                finalObject = "F800";
            }
            else
            {
                finalObject = m_SrcCode.GetStringFromHexAscii();
            }
            return finalObject;
        }

        /// <summary>
        /// If the folder already exists, every file in it is deleted before its full path is
        /// returned. Files in subfolders are not touched.
        /// </summary>
        protected string pGetPLCPath()
        {
            string sPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\Simulator PLC";

            DirectoryInfo oDir = new DirectoryInfo(sPath);
            if (oDir.Exists) //Si ya existe, borrar los archivos:
            {
                FileInfo[] files = oDir.GetFiles();
                for (int i = 0; i <= files.GetLength(0) - 1; i++)
                {
                    files[i].Delete();
                }
                return oDir.FullName;
            }

            oDir.Create();
            return oDir.FullName;
        }

        private int pCalculateCDBSize(byte numInps)
        {
            int bytes = DIM_CDB_PLC_HEADER + numInps * 3 + DIM_CDB_PLC_CDB_SIZE;
            return bytes;
        }

        /// <summary>
        /// Pads with spaces from the current length up to numChar inclusive, so a shorter line ends
        /// one character longer than numChar. For example, "abc" with numChar 5 gains three spaces
        /// and has length 6. A line already at least numChar long is returned unchanged.
        /// </summary>
        public string NormalizeLineLength(string line, int numChar)
        {
            int i;
            int lineLensStr = line.Length;
            if (lineLensStr < numChar)
            {
                for (i = lineLensStr; i <= numChar; i++)
                {
                    line = line + " ";
                }
            }
            return line;
        }
        #endregion "Source Code Methods"

        public void UpdateFwDimension()
        {
            ICompilerFactory factory = FactoryRepository.GetFactory<ICompilerFactory>();
            IAppObjectCompiler compiler = factory.CreateAppObjectCompiler(this);
            string test = compiler.GetHexStream(this);
        }
    }
}
