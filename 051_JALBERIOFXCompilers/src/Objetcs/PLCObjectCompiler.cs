/*
 * Compiles a programmable PLC object into one CDB byte block. Compile first turns the object's
 * source and variable files into hex code through the PLC compiler, which throws on errors before
 * any object state is changed. It then counts the used inputs and outputs, writes the sizes back
 * to the object and into its NumInputs/NumOutputs attributes, and builds a fixed-size header. That
 * header is filled with the raw bytes of the used inputs and selected attributes, and the compiled
 * code is appended after it.
 */
using System;
using JALBERIO.Common.Objects;
using ByteArray = JALBERIO.FX.Common.Database.DBTable.ByteArray;
using JALBERIO.FX.Objects.PLC;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Compilers.Objetcs
{
    /// <summary>
    /// Cmpiler Object per tipo Programmable PLC
    /// </summary>
    public class PLCObjectCompiler : NativeObjectCompiler
    {
        #region Costanti

        /// <summary>
        /// Bytes reserved in the header for each used input; the header grows by this amount per
        /// input up to nNumInIt.
        /// </summary>
        private const int DIM_CDB_PLC_OBJ_HEADER = 3;       // lunghezza Header CDB
        private const int DIM_CDB_PLC_CDB_SIZE = 2;         // Dimensione CDB della compilazione dell'oggetto ( variabile ).
        private const int DIM_CDB_PLC_DDB_SIZE = 2;         // Dimensione DDB ( variabile ).
        private const int DIM_CDB_PLC_HEADER = 7;           // Dimensione Header CDB Attribute di fissi

        #endregion

        #region Parametri e Variabili Interne

        /// <summary>
        /// A single instance is shared by every CompileCode call; its Errors list is read right
        /// after Compile1 to report the result of that call.
        /// </summary>
        private JALBERIO.FX.Objects.PLC.Compiler m_PlcCompiler;

        #endregion

        #region Costruttore

        /// <summary>
        /// Costruttore.
        /// </summary>
        public PLCObjectCompiler()
        {
            m_PlcCompiler = new JALBERIO.FX.Objects.PLC.Compiler();
        }

        #endregion

        #region Metodi Ereditati

        /// <summary>
        /// Compila l'oggetto PLC.
        /// </summary>
        /// <param name="obj">L'oggetto da compilare.</param>
        /// <returns>I byte compilati.</returns>
        public override ByteArray Compile(IAppObject obj)
        {
            string strCode;
            int nCDBdim, nDDBdim, cdbHeaderDim, cdbdim, nTotIntVars;
            byte nNumInIt = 0, nNumOutIt = 0;

            IPLCObject PLCobj = obj as IPLCObject;
            IObjectItem[] itemArr;
            ByteArray cdb;
            // Both branches reach the same IPLCObject overload, since the FSM overload only casts
            // and delegates.
            if (obj as IFsmPlcObject != null)
            {
                IFsmPlcObject fsm_obj = obj as IFsmPlcObject;
                strCode = this.CompileCode(eCompileType.BuildEntirely, fsm_obj);
            }
            else
                strCode = this.CompileCode(eCompileType.BuildEntirely, PLCobj);                                  // eseguo la compilazione.

            #region Ricavo Num Input e VarOutput

            // id counts only inputs that are not internally connected, and nNumInIt becomes the
            // position of the last one that is connected or VarField2. Example: external inputs A
            // connected, B free, C connected give ids 1, 2, 3, so nNumInIt is 3 and B is still
            // counted.
            int id = 0;
            // Num Inputs
            foreach (IInput oInput in obj.Inputs)
            {
                IPLCItem oItem = (IPLCItem)oInput;
                if (!(oItem.InternalConnected))
                {
                    id++;
                    if (oItem.IsConnected || oItem.ConnectionType == ePLCConnectionType.VarField2)
                        nNumInIt = (byte)id;
                }
            }
            // Num Variable Outputs
            id = 0;
            // Outputs follow the same rule, skipping internal outputs, so nNumOutIt is the
            // position of the last used one.
            foreach (IOutput oOutput in obj.Outputs)
            {
                IPLCItem oItem = (IPLCItem)oOutput;
                if (!(oItem as IOutput).IsInternal)
                {
                    id++;
                    if (oItem.IsConnected  || oItem.ConnectionType == ePLCConnectionType.VarField2)
                        nNumOutIt = (byte)id;
                }
            }

            #endregion

            // The code arrives as hex text, so 2 characters make 1 byte. Spaces, as the note below
            // says, are left out of this count.
            nCDBdim = (strCode.Replace(" ", "").Length / 2);

            // Example: with nNumInIt 3 the header is 7 + 3*3 + 2 = 18 bytes; code "0A 1B 2C" is 3
            // bytes, so cdbdim is 21.
            cdbHeaderDim = DIM_CDB_PLC_HEADER + (nNumInIt * DIM_CDB_PLC_OBJ_HEADER) + DIM_CDB_PLC_CDB_SIZE;
            cdbdim = cdbHeaderDim + nCDBdim;

            PLCobj.VariableFwDimension.CDB = nCDBdim;

            // The DDB variable part is one unit per counted output plus one per internal variable
            // that is not a timer, added to the object's fixed DDB size.
            nTotIntVars = nNumOutIt;
            if (PLCobj.PLCIntVars != null)
            {
                foreach (IPLCInternalVariable intVar in PLCobj.PLCIntVars)
                {
                    if (intVar.IntVarType != eIntVarType.InternalTimer)
                        nTotIntVars++;
                }
            }

            nDDBdim = nTotIntVars + PLCobj.FwDimension.DDB;
            PLCobj.VariableFwDimension.DDB = nTotIntVars;

            ByteArray cdbVariable = new ByteArray();

            cdbVariable.Add((byte)0x00);

            cdbVariable.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(PLCobj.FwID)));
            cdbVariable.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes((short)cdbdim)));
            cdbVariable.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes((short)nDDBdim)));

            // The item bytes are copied at DIM_CDB_PLC_HEADER plus each item's offset, so they
            // land after the leading fields written here.
            cdb = new ByteArray(cdbHeaderDim);
            cdb.CopyRange(0, cdbVariable);

            // Inputs and attributes are placed by FWInfo.Position, which counts from 1; the loop
            // below reads every slot, so positions are expected to fill 1..N once each.
            itemArr = new IObjectItem[PLCobj.Inputs.Count + PLCobj.Attributes.Count];
            foreach (IInput oInput in PLCobj.Inputs)
                itemArr[oInput.FWInfo.Position - 1] = oInput;

            foreach (IAttribute oAttr in PLCobj.Attributes)
            {
                itemArr[oAttr.FWInfo.Position - 1] = oAttr;
                // The counts are set here, before the copy loop, so the raw bytes copied for these
                // attributes hold the new values.
                if (oAttr.Name == "NumInputs")
                    this._setValue(oAttr, nNumInIt);
                else
                    if (oAttr.Name == "NumOutputs")
                        this._setValue(oAttr, nNumOutIt);
            }


            foreach (IObjectItem item in itemArr)
            {
                if (item.ItemCategory == eItemCategory.Input)
                {
                    IInput oInput = (IInput)item;
                    // Only inputs whose Index is below nNumInIt are copied; the rest of their area
                    // stays as created.
                    if (oInput.Index < nNumInIt)                       // ricopio solo gli input connessi (Bus + Var)
                        cdb.CopyRange(DIM_CDB_PLC_HEADER + oInput.FWInfo.Offset, oInput.FWInfo.Raw);
                }
                else
                    if (item.ItemCategory == eItemCategory.Attribute)      // ricopio solo gli attributi Num e Offset In
                    {
                        IAttribute attr = (IAttribute)item;
                        // "OffsetIn" is 8 characters long, so Substring(8) reads the input number,
                        // e.g. "OffsetIn2" gives 2. These attributes are kept only up to nNumInIt,
                        // and a non-numeric suffix makes byte.Parse throw.
                        if ((attr.Name.Contains("Num")) ||
                            ((attr.Name.Contains("OffsetIn")) && (byte.Parse(attr.Name.Substring(8)) <= nNumInIt)))
                        {
                            // The current value is re-encoded into FWInfo.Raw first, so the copy
                            // uses the value rather than stale bytes.
                            byte[] sourceV = JALBERIO.Common.Items.Converter.ValueToRaw(attr, true);
                            sourceV.CopyTo(attr.FWInfo.Raw, 0);

                            cdb.CopyRange(DIM_CDB_PLC_HEADER + attr.FWInfo.Offset, attr.FWInfo.Raw);

                        }                         
                    }
            }

            // The compiled code follows the header, so the inputs pointer arithmetic in the header
            // does not cover it.
            cdb.AddRange(BaseConverter.HexToByte(strCode));
            return cdb;
        }
        /// <summary>
        /// Compiles the specified fsm.
        /// </summary>
        /// <param name="compileType">Type of the compile.</param>
        /// <param name="fsm">The FSM.</param>
        /// <returns></returns>
        private string CompileCode(eCompileType compileType, IFsmPlcObject fsm)
        {
            return CompileCode(compileType, (IPLCObject)fsm);
        }
        /// <summary>
        /// Compiles the specified plc.
        /// </summary>
        /// <param name="compileType">Type of the compile.</param>
        /// <param name="plc">The PLC.</param>
        /// <returns></returns>
        /// <exception cref="System.Exception"></exception>
        private string CompileCode(eCompileType compileType, IPLCObject plc)
        {
            string sSource = plc.CreateSourceFile();
            string sVar = plc.CreateVarFile();
            string sError = "";
            int nNumErr;
            string sCode = null;            

            // Compile1 returns the number of errors and fills sCode through the ref argument only
            // for the caller to use when that number is zero.
            nNumErr = m_PlcCompiler.Compile1(sSource, sVar, ref sCode);              // eseguo la compilazione.

            if (nNumErr > 0)
            {
                // lista errori:
                for (int i = 0; i < nNumErr; i++)
                    sError = sError + m_PlcCompiler.Errors[i].ErrorAdvancedInfo + ": " + m_PlcCompiler.Errors[i].ErrorDescription + "\n";

                // Each error becomes one line of "info: description"; throwing here stops Compile
                // before the object's dimensions or attributes are touched.
                throw (new Exception(sError));
            }

            // note: ritorna 0 se compilazione OK con sCode valorizzato codice ritornato in Esadecimale con spazi...
            return sCode;
        }

        private void _setValue(IAttribute att, byte numItems)
        {
            // Only numeric-typed attributes take the count; any other type keeps its current
            // value.
            if (att.Type is INumericType)
                att.Value = att.Type.CreateValue(numItems);
        }

        #endregion
    }
}
