/*
 * Declares the COM interface of the project collection: Add takes a name, path, backbone numbers,
 * description, network interface name and database flag and returns a BelraVexProject, while
 * Remove takes the element as a VARIANT.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using MarshalAsAttribute = System.Runtime.InteropServices.MarshalAsAttribute;

namespace WelviLia
{
    [ComImport]
    [TypeLibType((short)4304)]
    [Guid("AFFC9C2A-03BE-4551-A917-A21DD24C1E16")]
    public interface _BelraVexProjects
    {
        /// <summary>
        /// All seven arguments are input-only, and useExistingDatabase is sent to the server as a
        /// plain bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809349)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexProject Add([In] [MarshalAs(UnmanagedType.BStr)] string Name, [In] [MarshalAs(UnmanagedType.BStr)] string path, [In] int backBoneStdId, [In] int backBoneSubnet, [In] [MarshalAs(UnmanagedType.BStr)] string description, [In] [MarshalAs(UnmanagedType.BStr)] string networkInterfaceName, [In] bool useExistingDatabase);

        /// <summary>
        /// element is a VARIANT, so the caller chooses what automation value to pass as the item to
        /// remove.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809350)]
        void Remove([In] [MarshalAs(UnmanagedType.Struct)] object element);
    }
}
