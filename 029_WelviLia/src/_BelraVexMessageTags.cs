/*
 * Declares a COM collection of message tags that adds by int id and returns an item for an id.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;

    [ComImport, Guid("3B82A6F8-266A-4EB9-BF5D-7716B8843013"), TypeLibType((short) 0x10d0)]
    public interface _BelraVexMessageTags
    {
        [DispId(0x6003000c)]
        void AddObject([In] int id);
        [DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexMessageTag get_itemById([In] int id);
    }
}
