/*
 * Declares a COM collection of network variables. An item can be looked up by id, by index or by
 * selector, each an int, and each lookup returns the item's interface.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x10d0), Guid("48C8DFA6-E2D3-48F6-B732-9A0595F54EC5")]
    public interface _BelraVexNetworkVariables
    {
        [DispId(0x60030011)]
        void AddObject([In] int id);
        [DispId(0x68030003)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexNetworkVariable get_itemById([In] int id);
        [DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexNetworkVariable get_itemByLonIndex([In] int Index);
        [DispId(0x68030000)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexNetworkVariable get_itemBySelector([In] int selector);
        /// <summary>
        /// Remove takes the element as a VARIANT, while RemoveById takes an int id.
        /// </summary>
        [DispId(0x60030012)]
        void Remove([In, MarshalAs(UnmanagedType.Struct)] object element);
        [DispId(0x60030013)]
        void RemoveById([In] int id);
    }
}
