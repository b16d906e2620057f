/*
 * Declares a COM interface with three timer getters, each taking an int and returning an int.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;

    [ComImport, Guid("EDDEE868-EAD0-4CA6-9FB9-999C80B91577"), TypeLibType((short) 0x10d0)]
    public interface _BelraVexLonTalkParams
    {
        [DispId(0x68030008)]
        int get_nonGroupTimerValue([In] int value);
        [DispId(0x68030002)]
        int get_repeatTimerValue([In] int value);
        [DispId(0x68030005)]
        int get_transmitTimerValue([In] int value);
    }
}
