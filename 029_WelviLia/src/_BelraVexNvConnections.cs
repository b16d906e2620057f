/*
 * Declares a COM collection of connections. It adds by id, returns an item by id, and removes one
 * element, one id or all items.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;

    [ComImport, Guid("5F88B61F-DF54-4841-A826-36835598D609"), TypeLibType((short) 0x10d0)]
    public interface _BelraVexNvConnections
    {
        [DispId(0x6003000d)]
        void AddObject([In] int id);
        [DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexNvConnection get_itemById([In] int id);
        /// <summary>
        /// The element is marshalled as a VARIANT, unlike RemoveById, which takes an int.
        /// </summary>
        [DispId(0x6003000e)]
        void Remove([In, MarshalAs(UnmanagedType.Struct)] object element);
        [DispId(0x60030010)]
        void RemoveAll();
        [DispId(0x6003000f)]
        void RemoveById([In] int id);
    }
}
