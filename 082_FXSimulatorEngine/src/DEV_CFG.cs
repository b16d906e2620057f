using System.Runtime.InteropServices;

namespace FXSimulatorEngine
{
    /// <summary>
    /// Device configuration handed to OE_Configure: database sizes, I/O counts, object limit and
    /// fail relay (EnumBExtension).
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct DEV_CFG
    {
        public int CDB;
        public int DDB;
        public int SDB;
        public byte NumDIs;
        public byte NumDOs;
        public byte NumAIs;
        public byte NumAOs;
        public byte MaxNumObjs;
        public byte FailRelay;

        public DEV_CFG(int cdb, int ddb, int sdb, byte nDIs, byte nDOs, byte nAIs, byte nAOs, byte maxNumObjs, byte failRel)
        {
            CDB = cdb;
            DDB = ddb;
            SDB = sdb;
            NumDIs = nDIs;
            NumDOs = nDOs;
            NumAIs = nAIs;
            NumAOs = nAOs;
            MaxNumObjs = maxNumObjs;
            FailRelay = failRel;
        }
    }

    /// <summary>
    /// Memory kinds of the core's hardware interface. The extension-module kinds are combined with
    /// the module address in the upper four bits, so every kind fits the lower four.
    /// </summary>
    public enum eLegacyHwType : byte
    {
        MEM_HwDiIn = 0,
        MEM_HwDiOut,
        MEM_HwAiIn,
        MEM_HwAiOut,
        MEM_XtxpDiIn,
        MEM_XtxpDiOut,
        MEM_XtxpAiIn,
        MEM_XtxpAiOut
    }

    /// <summary>
    /// Monitor kinds of the core's object areas beyond the firmware databases (eFWDBType 0-3):
    /// G_INT areas come back in the core's own byte order.
    /// </summary>
    public enum eMonEntryType : byte
    {
        G_INT = 4
    }
}
