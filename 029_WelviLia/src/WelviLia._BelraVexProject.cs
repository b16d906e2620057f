/*
 * Declares the COM interface of a project object, the largest surface in this group. It offers
 * indexed and keyed field access, open and close calls, and lookups by id, descriptor or current
 * selection, each qualified by a class id from eBelraVexClasses. It also offers transaction
 * control and a set of DS members that address items either by id and class or by an address
 * string. Lookups that return objects come back as IDispatch, so callers receive late-bound
 * objects that they cast or invoke by name.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using MarshalAsAttribute = System.Runtime.InteropServices.MarshalAsAttribute;

namespace WelviLia
{
    [ComImport]
    [TypeLibType((short)4304)]
    [Guid("90D4C0F1-D645-4934-B21F-3BF60F3ABC7A")]
    public interface _BelraVexProject
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027154)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027154)]
        void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027153)]
        VBA.VbVarType get_fieldType([In] int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027151)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027151)]
        void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);

        /// <summary>
        /// OpenProject and CloseProject take no arguments, so they act on the project that this COM
        /// object already represents.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809447)]
        void OpenProject();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809448)]
        void CloseProject();

        /// <summary>
        /// An id alone does not pick an object here; classId goes with it, and RemoveById,
        /// DSUnmarkItem, DSprop and the DS value calls use the same pair.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027149)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_objectById([In] int id, [In] eBelraVexClasses classId);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027148)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_collectionFromDescriptor([In] [MarshalAs(UnmanagedType.BStr)] string descriptor, [In] eBelraVexClasses classId);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027147)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_selectionCollection([In] eBelraVexClasses classidObjects);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809449)]
        void RemoveById([In] int id, [In] eBelraVexClasses classId);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027142)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexExtensions get_classedExtensions([In] eBelraVexClassedExtension classExtension);

        /// <summary>
        /// BeginTransaction, CancelTransaction and CommitTransaction are separate calls with no
        /// handle passed between them, so the COM object itself must track any open transaction.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809450)]
        void BeginTransaction();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809451)]
        void CancelTransaction();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809452)]
        void CommitTransaction();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809453)]
        void Compact();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809454)]
        void DSUnmarkItem([In] eBelraVexClasses classId, [In] int id);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809455)]
        void DSUnmarkAll();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027129)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_DSprop([In] eBelraVexDSprop prop, [In] int id, [In] eBelraVexClasses classId);

        /// <summary>
        /// set_DSprop takes its new value last, as p3, after the same prop, id and classId keys
        /// that get_DSprop reads with.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027129)]
        void set_DSprop([In] eBelraVexDSprop prop, [In] int id, [In] eBelraVexClasses classId, [In] [MarshalAs(UnmanagedType.Struct)] object p3);

        /// <summary>
        /// id and classId are passed by reference in both directions, so the callee may change
        /// them. vrProps travels as a VARIANT, and the call also returns an IDispatch object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809456)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object DSMarkFromAddress([In] [MarshalAs(UnmanagedType.BStr)] string address, [In] [MarshalAs(UnmanagedType.Struct)] object vrProps, [In] [Out] ref int id, [In] [Out] ref eBelraVexClasses classId);

        /// <summary>
        /// Besides the returned object, the callee may write values back through the by-reference
        /// parameters: id, classId, five BSTR name parts and the isHost flag.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027128)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_DSobjectFromAddress([In] [MarshalAs(UnmanagedType.BStr)] string address, [In] [Out] ref int id, [In] [Out] ref eBelraVexClasses classId, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string folderPath, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string deviceName, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string intfcName, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string lmName, [In] [Out] [MarshalAs(UnmanagedType.BStr)] ref string nvName, [In] [Out] ref bool isHost);

        /// <summary>
        /// This returns nothing directly; the read value comes back through the by-reference
        /// VARIANT value and its quality through quality. mode passes one of the
        /// eBelraVexDSValueMode options.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809457)]
        void GetDSvalue([In] int id, [In] eBelraVexClasses classId, [In] eBelraVexDSValueMode mode, [In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object value, [In] [Out] ref eBelraVexQuality quality);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809458)]
        void SetDSvalue([In] int id, [In] eBelraVexClasses classId, [In] [MarshalAs(UnmanagedType.Struct)] object value);

        /// <summary>
        /// Takes two network variable ids and returns a BelraVexNvConnection interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027125)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexNvConnection get_networkVariablesCommonConnection([In] int idNv1, [In] int idNv2);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809459)]
        void RestoreDevices();
    }
}
