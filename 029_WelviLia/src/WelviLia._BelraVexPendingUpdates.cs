/*
 * Declares the COM interface of a collection of pending updates keyed by integer id: AddObject
 * takes an id, and get_itemById returns a BelraVexPendingUpdate, marshalled as an interface
 * pointer rather than IDispatch.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace WelviLia
{

    [ComImport]
    [TypeLibType((short)4304)]
    [Guid("6292DA23-8692-42CC-A79B-D8FEFCA08FA2")]
    public interface _BelraVexPendingUpdates
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809355)]
        void AddObject([In] int id);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexPendingUpdate get_itemById([In] int id);
    }

}
