/*
 * Gives approximate firmware memory figures for the IOM preview: an existing object's saving is
 * read from its FwDimension, and a new IOM object's CDB and DDB are computed from its connected
 * inputs and outputs, outputs and attributes. Only CDB and DDB are estimated.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.FX.Common;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;

using JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.IOM
{
    public class IOMFakeCompiler
    {
        private const int DIM_HEADER_SIZE = 21;

        public MemorySpace GetObjectSaving(IAppObject oAppObject)
        {
            MemorySpace mem = new MemorySpace();
            mem.CDB = oAppObject.FwDimension.CDB;
            mem.DDB = oAppObject.FwDimension.DDB;
            mem.SDB = oAppObject.FwDimension.SDB;
            return mem;
        }
        
        public MemorySpace CalculateMemoryUsage(IIOMObject oObject)
        {
            MemorySpace mem = new MemorySpace();
            mem.CDB = CalculateCDBSize(oObject);
            mem.DDB = CalculateDDBSize(oObject);            
            return mem;
        }

        /// <summary>
        /// CDB is 30 plus 8 per connected input, 5 per connected output and the type length plus 4
        /// per attribute. Example: 2 connected inputs, 1 connected output and 3 attributes of
        /// length 2 give 30 + 16 + 5 + 18 = 69.
        /// </summary>
        private int CalculateCDBSize(IIOMObject appObj)
        {
            int cdbSize = 0;

            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IInput> iList = appObj.Inputs.FindAll(oIn => oIn.IsConnected);
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IOutput> oList = appObj.Outputs.FindAll(oOut => oOut.IsConnected);

            int ni = (iList != null) ? iList.Count : 0;
            int no = (oList != null) ? oList.Count : 0;

            cdbSize = 30;
            cdbSize += (ni * 8);
            cdbSize += (no * 5);

            foreach (IObjectItem attr in appObj.Attributes)
            {
                cdbSize += (attr.Value.Type.Length + 4);
            }

            return cdbSize;
        }

        /// <summary>
        /// Counts header and output storage, pads to an even size, adds the pointer fields and a
        /// second copy of the output values, then the bytes for input and output connection bits.
        /// Example: one output of length 4 with no connections gives 6 + 2 + 4 = 12, then 26, then
        /// 30, plus 1 and 1 for the connection bytes, which is 32.
        /// </summary>
        private int CalculateDDBSize(IIOMObject appObj)
        {
            int ddbSize = 0;

            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IInput> iList = appObj.Inputs.FindAll(oIn => oIn.IsConnected);
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IOutput> oList = appObj.Outputs.FindAll(oOut => oOut.IsConnected);

            int iBinaryConns = (iList != null) ? iList.Count : 0;
            int oBinaryConns = (oList != null) ? oList.Count : 0;

            ddbSize = 4 + 2; //object identifier, always unconnected IOM Objects
            ddbSize += (appObj.Outputs.Count * 2); //number of outputs + last edit
            foreach (IObjectItem oOut in appObj.Outputs)
                ddbSize +=  oOut.Type.Length; //output values
            if (ddbSize % 2 > 0)
                ddbSize++;

            ddbSize += (4 + 4); //conversion pointer + conversion timestamp
            ddbSize += (2 + 4); //alarm level + alarm pointer

            foreach (IObjectItem oOut in appObj.Outputs)
                ddbSize +=  oOut.Type.Length;

            // The rounding gives 1 byte for 0 to 4 connections and 2 bytes for 5 connections,
            // since (5 + 7) / 8 + 0.5 = 2.
            ddbSize += (int)(( (iBinaryConns) + 7 ) / 8D + 0.5);
            ddbSize += (int)(( (oBinaryConns) + 7 ) / 8D + 0.5);

            return ddbSize;
        }
    }
}
