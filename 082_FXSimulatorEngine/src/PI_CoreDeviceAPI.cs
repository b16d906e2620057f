/*
 * Binds the simulator's native core engine DLL through P/Invoke static externs. OE_Initialize
 * returns a UInt16 handle, and every later entry point except the two calibration calls takes that
 * handle first. The entry points configure, load, command, terminate and timestamp an engine
 * instance, and read or write variables, object areas, hardware inputs and outputs through
 * caller-allocated byte arrays.
 */
using System;

using System.Runtime.InteropServices;

namespace FXSimulatorEngine
{
    public class PI_CoreDeviceAPI
    {
        /// <summary>
        /// Unix epoch origin as a mutable public static field with unspecified DateTimeKind, so any
        /// code can reassign it.
        /// </summary>
        public static DateTime WIN32DATEORIG = new DateTime(1970, 1, 1);
        /// <summary>
        /// With no EntryPoint given, each extern binds to the native export of the same name using
        /// default marshalling.
        /// </summary>
        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern UInt16 OE_Initialize();

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern void OE_Terminate(UInt16 handle);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_Command(UInt16 handle, int k);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_Configure(UInt16 handle, ref DEV_CFG dev);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_LoadApplication(UInt16 handle, UInt16 usLength, byte[] rwdtStreamApp);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern Int64 OE_GetTimeStamp(UInt16 handle);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_SetTimeStamp(UInt16 handle, Int64 time);

        /// <summary>
        /// The byte parameter picks a value type and the UInt16 an index; the byte array carries
        /// the raw value, with no length passed alongside it.
        /// </summary>
        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_SetVarValue(ushort handle, byte yType, UInt16 u16Number, byte[] rwbVarValue);


        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_GetVarValue(ushort handle, byte yType, UInt16 u16Number, byte[] rwbVarValue);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_GetObjectArea(ushort handle, byte yType, UInt16 u16Obj, UInt16 u16Offset, UInt16 u16Length, byte[] rwbObjVal);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_SetObjectArea(ushort handle, byte yType, UInt16 u16Obj, UInt16 u16Offset, UInt16 u16Length, byte[] rwbObjVal);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_SetHWInputs(ushort handle, byte yType, UInt16 u16Number, byte[] rwbHwVal);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_GetHWOutputs(ushort handle, byte yType, UInt16 u16Number, byte[] rwbHwVal);

        /// <summary>
        /// Two parallel arrays share one byte-sized count, so at most 255 entries can be described
        /// in one call.
        /// </summary>
        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_GetCalibrations(byte[] yType, UInt16[] puValue, byte size);

        [DllImport("JALBERIO.FX.Simulator.CoreEngine.dll")]
        public static extern int OE_GetCalibrations2(byte yCalibMode, UInt16[] puValue);
    }
}
