/*
 * Declares a COM collection interface keyed by int id. AddObject takes an id, and get_itemById
 * returns the item as an interface pointer.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;

    [ComImport, Guid("C4C36659-AD9A-4A1E-9D5C-A96140235B79"), TypeLibType((short) 0x10d0)]
    public interface _BelraVexLonmarkObjects
    {
        [DispId(0x6003000c)]
        void AddObject([In] int id);
        [DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexLonMarkObject get_itemById([In] int id);
    }
}
