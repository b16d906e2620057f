/*
 * Declares the COM interface of a scan object whose single member, Launch, takes no arguments and
 * returns a bool from the native server.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace WelviLia
{
    [ComImport]
    [TypeLibType((short)4304)]
    [Guid("BE4A9142-14B1-420C-9415-41D8CFB74C32")]
    public interface _BelraVexScan
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809357)]
        bool Launch();
    }
}
