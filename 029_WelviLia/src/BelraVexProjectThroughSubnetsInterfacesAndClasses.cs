/*
 * Declares managed views of a COM component's project, project settings, projects collection,
 * scan, BelraVexStdXcvrs collection, subnet and subnet collection objects. Each object appears
 * three times under one Guid value. The underscore-prefixed interface lists the members with their
 * DispIds and marshalling. A same-named interface carries a CoClass attribute so C# can write new
 * on it. A ComImport class has extern members that the runtime forwards to the live COM object.
 * Callers obtain objects through new, through BelraVexProjects.Add returning a BelraVexProject, or
 * through BelraVexSubnets members returning BelraVexSubnet wrappers. No type declares a field, so
 * every value lives in the component and each call crosses to it.
 */
namespace WelviLia {
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The CoClass attribute lets callers write new BelraVexProject(). The runtime then creates
    /// BelraVexProjectClass, using the Guid on that class as the CLSID, and hands back this interface.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(BelraVexProjectClass))]
    [System.Runtime.InteropServices.GuidAttribute("D5EE0222-D413-46F3-A3F0-DC5DC3043244")]
    public interface BelraVexProject : _BelraVexProject {
    }
    
    /// <summary>
    /// Holds every member of the project object in slot order. Because it has no InterfaceType
    /// attribute the runtime treats it as dual. Early-bound calls use each declaration's position,
    /// while late-bound callers use the DispId. Moving, inserting or removing a member here shifts
    /// every later slot, so calls would reach the wrong native method. The TypeLibType value 2 is
    /// the TypeLibTypeFlags.FCanCreate flag.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("D5EE0222-D413-46F3-A3F0-DC5DC3043244")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    public interface _BelraVexProject {
        
        /// <summary>
        /// Reads one field as a VARIANT, unboxed to object, so a VT_EMPTY result arrives as null.
        /// It shares its DispId with set_fieldValue because the two are the get and put halves of
        /// one indexed property. C# cannot declare a named indexed property on an imported
        /// interface, so both halves appear as methods.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027154)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index);
        
        /// <summary>
        /// This is the put half of fieldValue: Index selects the field and p1 carries the new value
        /// as a VARIANT, so a null p1 is sent as VT_EMPTY. Nothing checks the value's type on the
        /// managed side. A value the component rejects comes back as a failure HRESULT, which the
        /// runtime throws as an exception.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027154)))]
        void set_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Returns a VBA.VbVarType enum value for an int Index, taken from the referenced VBA type
        /// library. No set_fieldType with this DispId is declared, so the member is read-only.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027153)))]
        VBA.VbVarType get_fieldType([System.Runtime.InteropServices.InAttribute()] int Index);
        
        /// <summary>
        /// This is the get half of propertyValue. Unlike fieldValue, its key is a VARIANT rather
        /// than an int, so any boxed value compiles as the key and only the component decides which
        /// keys it accepts.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027151)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field);
        
        /// <summary>
        /// This is the put half of propertyValue, with field as the key and p1 as the value, both
        /// sent as VARIANTs. The new value must stay last, after the key, because a COM property
        /// put places the assigned value after the index arguments.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027151)))]
        void set_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Takes no arguments and returns nothing, so the only outcome a caller sees is a normal
        /// return or an exception from a failure HRESULT. This declaration enforces no call order
        /// relative to CloseProject or any other member.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809447)))]
        void OpenProject();
        
        /// <summary>
        /// A bare call with no arguments and no result. It does not release the runtime callable
        /// wrapper the caller holds; releasing it takes Marshal.ReleaseComObject or the wrapper's
        /// own finalization.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809448)))]
        void CloseProject();
        
        /// <summary>
        /// Looks up an object by the pair id and classId and returns it as IDispatch. The result is
        /// therefore a plain object that must be cast to a known interface or used through dynamic.
        /// A null pointer from the component arrives as null.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027149)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_objectById([System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId);
        
        /// <summary>
        /// Returns an IDispatch collection for a descriptor string and a class value. The
        /// descriptor is marshalled as a BSTR, and a null string is passed as a null BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027148)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_collectionFromDescriptor([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string descriptor, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId);
        
        /// <summary>
        /// Takes only a class value, named classidObjects here where the other members say classId.
        /// Parameter names have no effect on COM marshalling, which is purely positional, and the
        /// result is late-bound like the other IDispatch getters.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027147)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_selectionCollection([System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classidObjects);
        
        /// <summary>
        /// Removes by the same id and classId pair that get_objectById looks up. The runtime does
        /// not release or invalidate any wrapper a caller already holds for that object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809449)))]
        void RemoveById([System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId);
        
        /// <summary>
        /// This returns a typed BelraVexExtensions interface rather than IDispatch. The runtime wraps
        /// it in a runtime callable wrapper that keeps the COM object alive until released.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027142)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        BelraVexExtensions get_classedExtensions([System.Runtime.InteropServices.InAttribute()] eBelraVexClassedExtension classExtension);
        
        /// <summary>
        /// Takes no arguments and returns no result. Its name pairs it with CancelTransaction and
        /// CommitTransaction, but the declarations do not link the three. A caller using them
        /// together can put the cancel in a finally or catch block, so that an exception thrown
        /// between begin and commit still reaches it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809450)))]
        void BeginTransaction();
        
        /// <summary>
        /// Its slot sits between BeginTransaction and CommitTransaction. Swapping its declaration
        /// with CommitTransaction would still compile, because the signatures are identical, but
        /// early-bound calls meant to cancel would then commit.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809451)))]
        void CancelTransaction();
        
        /// <summary>
        /// Returns nothing, so a failed commit can only be detected by catching the exception the
        /// runtime throws for a failure HRESULT.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809452)))]
        void CommitTransaction();
        
        /// <summary>
        /// Takes no arguments and returns no result; a normal return or an exception is all the
        /// managed side observes.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809453)))]
        void Compact();
        
        /// <summary>
        /// Takes classId first and id second, the reverse of RemoveById, get_objectById and the DS
        /// value members. A call with the two swapped does not compile, since an enum never
        /// converts implicitly to int.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809454)))]
        void DSUnmarkItem([System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] int id);
        
        /// <summary>
        /// The keyless counterpart of DSUnmarkItem. It has no return value, so it cannot report how
        /// many items it affected.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809455)))]
        void DSUnmarkAll();
        
        /// <summary>
        /// An indexed getter whose index has three parts: prop, id and classId, all passed by value
        /// in that order. The result is a VARIANT unboxed to object, so callers should check its
        /// runtime type before casting.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027129)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_DSprop([System.Runtime.InteropServices.InAttribute()] eBelraVexDSprop prop, [System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId);
        
        /// <summary>
        /// This is the put half of DSprop and shares its DispId. The three index values come in the
        /// same order as in the getter, and the new value p3, the fourth parameter, must stay last.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027129)))]
        void set_DSprop([System.Runtime.InteropServices.InAttribute()] eBelraVexDSprop prop, [System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p3);
        
        /// <summary>
        /// Takes an address string and a VARIANT of properties and returns an IDispatch object. It
        /// can also write back through id and classId, which are ref parameters marked In and Out.
        /// The caller's current values are sent, and afterwards the variables hold whatever the
        /// component left there. C# requires both to be assigned first, for example int id = 0.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809456)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object DSMarkFromAddress([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string address, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object vrProps, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int id, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref eBelraVexClasses classId);
        
        /// <summary>
        /// Resolves an address into an IDispatch object and fills eight ref outputs: id, classId,
        /// five BSTR strings and isHost. Each ref string is sent as a BSTR and then replaced by a
        /// new managed string built from the BSTR returned, so a null input can come back non-null.
        /// The isHost flag travels as a VARIANT_BOOL, the COM interop default for bool. The
        /// component reads and writes the parameters by position, so their order must not change.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027128)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_DSobjectFromAddress([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string address, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int id, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string folderPath, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string deviceName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string intfcName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string lmName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string nvName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool isHost);
        
        /// <summary>
        /// Returns nothing directly. The value arrives through the ref value as a VARIANT and its
        /// quality through the ref quality, while mode is input only. Because value is both In and
        /// Out, whatever the caller puts in it is marshalled to the component first, so an initial
        /// null is sent as VT_EMPTY.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809457)))]
        void GetDSvalue([System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] eBelraVexDSValueMode mode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object value, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref eBelraVexQuality quality);
        
        /// <summary>
        /// The write counterpart of GetDSvalue, with the same id and classId order but no mode and
        /// no quality. The value goes in by value as a VARIANT, and nothing comes back except a
        /// possible exception.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809458)))]
        void SetDSvalue([System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object value);
        
        /// <summary>
        /// This takes two network variable ids and returns a typed BelraVexNvConnection interface. The
        /// shown code does not say what it returns when the two have no common connection.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027125)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        BelraVexNvConnection get_networkVariablesCommonConnection([System.Runtime.InteropServices.InAttribute()] int idNv1, [System.Runtime.InteropServices.InAttribute()] int idNv2);
        
        /// <summary>
        /// As the final declaration it occupies the last slot. Inserting anything before it would
        /// shift its position and send early-bound calls elsewhere.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809459)))]
        void RestoreDevices();
    }
    
    /// <summary>
    /// This is the creatable class behind new BelraVexProject(). Its Guid is the CLSID passed to
    /// CoCreateInstance, so the component must be registered for construction to succeed.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("D5EE0222-D413-46F3-A3F0-DC5DC3043244")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class BelraVexProjectClass : _BelraVexProject, BelraVexProject {
        
        #region Wrappers for IDL accessor: '_BelraVexProject.fieldValue'
        
        /// <summary>
        /// Has no body: extern with MethodImplOptions.InternalCall on a ComImport class makes the
        /// runtime route the call to the COM object, through the _BelraVexProject slot this method
        /// implements. SpecialName marks it as a property accessor in metadata.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027154)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index);
        
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.fieldValue'
        
        /// <summary>
        /// Mirrors the put accessor. Its DispId, its parameter order and the MarshalAs on p1 must
        /// stay equal to the interface declaration, so that calls made through the class and
        /// through the interface marshal alike.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027154)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.fieldType'
        
        /// <summary>
        /// Mirrors get_fieldType. The VBA.VbVarType result comes back as an enum with no MarshalAs,
        /// because enums cross as their underlying integer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027153)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern VBA.VbVarType get_fieldType([System.Runtime.InteropServices.InAttribute()] int Index);
        
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.propertyValue'
        
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027151)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field);
        
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.propertyValue'
        
        /// <summary>
        /// Mirrors the put half of propertyValue. The key and the value are both boxed into
        /// VARIANTs, so a null for either is sent as VT_EMPTY and the component decides whether
        /// that is acceptable.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027151)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.objectById'
        
        /// <summary>
        /// This mirrors _BelraVexProject.get_objectById exactly. The MarshalAs on the return must
        /// match the interface declaration, or the two views of the call disagree.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027149)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_objectById([System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId);
        
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.collectionFromDescriptor'
        
        /// <summary>
        /// Mirrors get_collectionFromDescriptor. The marshaller allocates a BSTR for the descriptor
        /// for the duration of the call and frees it afterwards, and it wraps the result as a
        /// late-bound object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027148)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_collectionFromDescriptor([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string descriptor, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId);
        
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.selectionCollection'
        /// <summary>
        /// Keeps the parameter name classidObjects from the interface. Renaming it here alone would
        /// not break the interface mapping, but named-argument calls would then need different
        /// names on the class and on the interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027147)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_selectionCollection([System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classidObjects);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.classedExtensions'
        /// <summary>
        /// Mirrors get_classedExtensions. A null pointer from the component becomes null, and a
        /// non-null pointer is wrapped so the caller can use it as BelraVexExtensions without a
        /// cast.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027142)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern BelraVexExtensions get_classedExtensions([System.Runtime.InteropServices.InAttribute()] eBelraVexClassedExtension classExtension);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.DSprop'
        
        /// <summary>
        /// Mirrors get_DSprop, with prop, id and classId in that order. The boxed result's CLR type
        /// follows the VARIANT type the component returns. For example, VT_I4 arrives as an int and
        /// VT_BSTR as a string.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027129)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_DSprop([System.Runtime.InteropServices.InAttribute()] eBelraVexDSprop prop, [System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId);
        
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.DSprop'
        
        /// <summary>
        /// Mirrors set_DSprop. The value p3 follows the three index arguments, matching the
        /// getter's index order, and takes the last position that a COM put requires for the
        /// assigned value.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027129)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_DSprop([System.Runtime.InteropServices.InAttribute()] eBelraVexDSprop prop, [System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p3);
        
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProject.networkVariablesCommonConnection'
        /// <summary>
        /// Mirrors get_networkVariablesCommonConnection. idNv1 and idNv2 are both int, so a call
        /// with the two swapped compiles, and the declaration gives no sign of whether their order
        /// matters.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027125)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern BelraVexNvConnection get_networkVariablesCommonConnection([System.Runtime.InteropServices.InAttribute()] int idNv1, [System.Runtime.InteropServices.InAttribute()] int idNv2);
        #endregion
        
        /// <summary>
        /// This is a plain method rather than an accessor, so it carries no SpecialName. Like every
        /// extern member here it is supplied by the runtime, and a failure HRESULT becomes a
        /// managed exception before control returns.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809447)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void OpenProject();
        
        /// <summary>
        /// Calling through the class or through _BelraVexProject reaches the same native method,
        /// because this member implements that interface slot.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809448)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void CloseProject();
        
        /// <summary>
        /// Mirrors RemoveById, with id before classId. DSUnmarkItem, by contrast, takes the two the
        /// other way round.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809449)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void RemoveById([System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId);
        
        /// <summary>
        /// The order of members inside the class does not affect dispatch, because each call goes
        /// through the interface slot the member implements. Only the order in _BelraVexProject
        /// matters.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809450)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void BeginTransaction();
        
        /// <summary>
        /// Mirrors CancelTransaction. If the COM object behind the wrapper has already been
        /// released, the call throws InvalidComObjectException instead of reaching the component.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809451)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void CancelTransaction();
        
        /// <summary>
        /// Mirrors CommitTransaction, with no arguments and no result. Every call crosses to the
        /// component, so a call from another thread may be marshalled into the COM object's
        /// apartment.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809452)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void CommitTransaction();
        
        /// <summary>
        /// Mirrors Compact. Extern members cannot have a body, because the runtime supplies the
        /// implementation.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809453)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void Compact();
        
        /// <summary>
        /// Mirrors DSUnmarkItem, with classId first as in the interface. If the order differed,
        /// this method would no longer implement the interface member, and the class would fail to
        /// compile.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809454)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void DSUnmarkItem([System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] int id);
        
        /// <summary>
        /// Mirrors DSUnmarkAll and takes no arguments.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809455)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void DSUnmarkAll();
        
        /// <summary>
        /// Mirrors DSMarkFromAddress. On return the runtime copies the component's values for id
        /// and classId back into the caller's variables, so reading them afterwards gives the
        /// component's values rather than the inputs, unless the component left them unchanged.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809456)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern object DSMarkFromAddress([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string address, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object vrProps, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int id, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref eBelraVexClasses classId);
        
        /// <summary>
        /// This carries the nine-parameter signature of _BelraVexProject.get_DSobjectFromAddress. Any
        /// change to a parameter's type or MarshalAs must be made in both places.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027128)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_DSobjectFromAddress([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string address, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref int id, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string folderPath, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string deviceName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string intfcName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string lmName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string nvName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool isHost);
        
        /// <summary>
        /// Mirrors GetDSvalue. For example, with object value = null and a quality variable both
        /// passed by ref, after the call value holds a boxed object whose CLR type follows the
        /// VARIANT type placed in it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809457)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void GetDSvalue([System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] eBelraVexDSValueMode mode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object value, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref eBelraVexQuality quality);
        
        /// <summary>
        /// Mirrors SetDSvalue. The value is boxed into a VARIANT by its CLR type, so an int goes as
        /// VT_I4 and a double as VT_R8.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809458)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void SetDSvalue([System.Runtime.InteropServices.InAttribute()] int id, [System.Runtime.InteropServices.InAttribute()] eBelraVexClasses classId, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object value);
        
        /// <summary>
        /// Mirrors RestoreDevices, with no arguments and no result.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809459)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void RestoreDevices();
    }
    
    /// <summary>
    /// This is the coclass interface for project settings: new BelraVexProjectSettings() creates
    /// BelraVexProjectSettingsClass and returns it as this type. Its TypeLibType value 4304
    /// combines FDispatchable, FNonExtensible, FDual and FHidden, which are 4096 + 128 + 64 + 16.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("9298B1CC-ABE9-4EA3-9D89-8A82BDF40CAE")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(BelraVexProjectSettingsClass))]
    public interface BelraVexProjectSettings : _BelraVexProjectSettings {
    }
    
    /// <summary>
    /// As with _BelraVexProject, this has no InterfaceType attribute, so it is dual and its slot order
    /// is the declaration order. Do not reorder it.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("9298B1CC-ABE9-4EA3-9D89-8A82BDF40CAE")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    public interface _BelraVexProjectSettings {
        
        /// <summary>
        /// Here get_fieldType precedes get_fieldValue, unlike in _BelraVexProject. Each interface's
        /// order follows its own type library entry, so the two must not be aligned with each
        /// other.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027116)))]
        VBA.VbVarType get_fieldType([System.Runtime.InteropServices.InAttribute()] int Index);
        
        /// <summary>
        /// Reads a settings field as a VARIANT. Its DispId differs from
        /// _BelraVexProject.get_fieldValue, so a late-bound caller must use the id on this
        /// interface rather than reuse the project's.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027115)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index);
        
        /// <summary>
        /// This is the put half of the settings fieldValue, with Index first and the value p1 last
        /// as a VARIANT.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027115)))]
        void set_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// This is the get half of directDBfield, keyed by a VARIANT field like propertyValue. It
        /// has its own DispId, so the component treats it as a separate member even though the
        /// signatures match.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027114)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_directDBfield([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field);
        
        /// <summary>
        /// This is the put half of directDBfield. Its signature equals set_propertyValue's, so
        /// swapping the two declarations would still compile, but early-bound calls would reach the
        /// other member's slot.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027114)))]
        void set_directDBfield([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// This is the get half of propertyValue on the settings object. The key goes in as a
        /// VARIANT, and the result comes back unboxed from a VARIANT.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027113)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field);
        
        /// <summary>
        /// This is the put half of propertyValue and the last slot of the settings interface. The
        /// field and p1 arguments both cross as VARIANTs.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027113)))]
        void set_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
    }
    
    /// <summary>
    /// The creatable class for project settings. ClassInterfaceType.None means no class interface
    /// is generated, so its COM view is _BelraVexProjectSettings, and its extern members forward to
    /// that interface's slots.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("9298B1CC-ABE9-4EA3-9D89-8A82BDF40CAE")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class BelraVexProjectSettingsClass : _BelraVexProjectSettings, BelraVexProjectSettings {
        
        #region Wrappers for IDL accessor: '_BelraVexProjectSettings.fieldType'
        /// <summary>
        /// Mirrors the settings get_fieldType, with the same DispId and a VbVarType result.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027116)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern VBA.VbVarType get_fieldType([System.Runtime.InteropServices.InAttribute()] int Index);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProjectSettings.fieldValue'
        /// <summary>
        /// Mirrors the settings get_fieldValue. A VT_EMPTY result arrives as null and a VT_NULL
        /// result as DBNull.Value.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027115)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProjectSettings.fieldValue'
        /// <summary>
        /// Mirrors the settings set_fieldValue, keeping the interface order of Index and then p1.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027115)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProjectSettings.directDBfield'
        /// <summary>
        /// Mirrors get_directDBfield; the @ on field changes nothing in metadata.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027114)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_directDBfield([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProjectSettings.directDBfield'
        /// <summary>
        /// Mirrors set_directDBfield. The key and the new value are both boxed into VARIANTs before
        /// the call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027114)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_directDBfield([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProjectSettings.propertyValue'
        /// <summary>
        /// Mirrors the settings get_propertyValue. A failure HRESULT is thrown rather than returned
        /// as null.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027113)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexProjectSettings.propertyValue'
        /// <summary>
        /// Mirrors the settings set_propertyValue and is the final member of this class.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027113)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        #endregion
    }
    
    /// <summary>
    /// new BelraVexProjects() creates BelraVexProjectsClass through this CoClass link.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("D03ACB63-581D-4B75-BAF9-B0C70D167E6D")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(BelraVexProjectsClass))]
    public interface BelraVexProjects : _BelraVexProjects {
    }
    
    /// <summary>
    /// The dual interface of the projects collection, with two slots: Add, then Remove. Their
    /// declaration order is their slot order.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("D03ACB63-581D-4B75-BAF9-B0C70D167E6D")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    public interface _BelraVexProjects {
        
        /// <summary>
        /// Returns a typed BelraVexProject wrapper built from seven arguments. Name, path,
        /// description and networkInterfaceName travel as BSTRs, backBoneStdId and backBoneSubnet
        /// as ints, and useExistingDatabase as a VARIANT_BOOL, where true becomes -1. Swapping two
        /// of the string arguments compiles without complaint, so named arguments keep them
        /// straight.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809349)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        BelraVexProject Add([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string path, [System.Runtime.InteropServices.InAttribute()] int backBoneStdId, [System.Runtime.InteropServices.InAttribute()] int backBoneSubnet, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string description, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string networkInterfaceName, [System.Runtime.InteropServices.InAttribute()] bool useExistingDatabase);
        
        /// <summary>
        /// Takes the element to remove as a VARIANT, so any boxed value compiles as the argument.
        /// The declaration does not fix which forms the component accepts.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809350)))]
        void Remove([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object element);
    }
    
    /// <summary>
    /// The creatable projects collection. new BelraVexProjects() yields an instance of it through
    /// the CoClass link, and it implements both interfaces, so a wrapper can be used as either.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("D03ACB63-581D-4B75-BAF9-B0C70D167E6D")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class BelraVexProjectsClass : _BelraVexProjects, BelraVexProjects {
        
        /// <summary>
        /// The return MarshalAs Interface gives a typed BelraVexProject wrapper. The caller owns that
        /// reference and can release it with Marshal.ReleaseComObject.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809349)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        public virtual extern BelraVexProject Add([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string path, [System.Runtime.InteropServices.InAttribute()] int backBoneStdId, [System.Runtime.InteropServices.InAttribute()] int backBoneSubnet, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string description, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string networkInterfaceName, [System.Runtime.InteropServices.InAttribute()] bool useExistingDatabase);
        
        /// <summary>
        /// Mirrors Remove. A COM wrapper passed as element is marshalled as a VT_DISPATCH or
        /// VT_UNKNOWN VARIANT holding its underlying interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809350)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void Remove([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object element);
    }
    
    /// <summary>
    /// new BelraVexScan() creates BelraVexScanClass through this CoClass link.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("0C0A399E-71B8-4E2E-BE30-3420787E61A9")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(BelraVexScanClass))]
    public interface BelraVexScan : _BelraVexScan {
    }
    
    /// <summary>
    /// The single-method dual interface of the scan object.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("0C0A399E-71B8-4E2E-BE30-3420787E61A9")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    public interface _BelraVexScan {
        
        /// <summary>
        /// Without PreserveSig the native method's HRESULT is hidden, and its retval VARIANT_BOOL
        /// becomes this bool. A false result is therefore a normal return, while a failure HRESULT
        /// is thrown.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809357)))]
        bool Launch();
    }
    
    /// <summary>
    /// The creatable scan class behind new BelraVexScan(). Its single extern member forwards to the
    /// Launch slot of _BelraVexScan.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("0C0A399E-71B8-4E2E-BE30-3420787E61A9")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class BelraVexScanClass : _BelraVexScan, BelraVexScan {
        
        /// <summary>
        /// This must keep the same bool return marshalling as _BelraVexScan.Launch.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809357)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern bool Launch();
    }
    
    /// <summary>
    /// The coclass interface for the BelraVexStdXcvrs collection, with the same TypeLibType flags
    /// as the other coclass interfaces. new BelraVexStdXcvrs() creates BelraVexStdXcvrsClass.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("CEC7C520-DBD3-4696-8673-7B1BFCBF4F07")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(BelraVexStdXcvrsClass))]
    public interface BelraVexStdXcvrs : _BelraVexStdXcvrs {
    }
    
    /// <summary>
    /// DefaultMember("Item") names Item as the default member, and DispId 0 on get_item is the COM
    /// default-member id. Late-bound callers that index the object directly reach get_item.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("CEC7C520-DBD3-4696-8673-7B1BFCBF4F07")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    [System.Reflection.DefaultMemberAttribute("Item")]
    public interface _BelraVexStdXcvrs {
        
        /// <summary>
        /// Looks an element up by a VARIANT key and returns a typed BelraVexStdXcvr, and a null key
        /// is sent as VT_EMPTY. C# sees no indexer here because get_item is a method rather than an
        /// Item property, so callers call get_item explicitly.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(0)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        BelraVexStdXcvr get_item([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object element);
    }
    
    /// <summary>
    /// The creatable class for the BelraVexStdXcvrs collection; its only member is get_item.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("CEC7C520-DBD3-4696-8673-7B1BFCBF4F07")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class BelraVexStdXcvrsClass : _BelraVexStdXcvrs, BelraVexStdXcvrs {
        
        #region Wrappers for IDL accessor: '_BelraVexStdXcvrs.Item'
        /// <summary>
        /// Mirrors get_item, keeping DispId 0 from the interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(0)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern BelraVexStdXcvr get_item([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object element);
        #endregion
    }
    
    /// <summary>
    /// new BelraVexSubnet() creates BelraVexSubnetClass through this CoClass link.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("6240D79E-95D1-4B22-8D64-C870CF62CDA8")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(BelraVexSubnetClass))]
    public interface BelraVexSubnet : _BelraVexSubnet {
    }
    
    /// <summary>
    /// The dual interface of a single subnet: fieldType, the get and put halves of fieldValue,
    /// directDBfield and propertyValue, then Remove. It follows the same member order as
    /// _BelraVexProjectSettings but uses its own DispIds.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("6240D79E-95D1-4B22-8D64-C870CF62CDA8")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    public interface _BelraVexSubnet {
        
        /// <summary>
        /// Returns a VbVarType for Index. No setter shares this DispId, so the member is read-only.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027082)))]
        VBA.VbVarType get_fieldType([System.Runtime.InteropServices.InAttribute()] int Index);
        
        /// <summary>
        /// This is the get half of the subnet's fieldValue, a VARIANT unboxed to object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027081)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index);
        
        /// <summary>
        /// This is the put half, sharing its DispId with get_fieldValue and taking Index and then
        /// the value.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027081)))]
        void set_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// This is the get half of directDBfield on the subnet, keyed by a VARIANT.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027080)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_directDBfield([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field);
        
        /// <summary>
        /// This is the put half of directDBfield. Both arguments are boxed into VARIANTs.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027080)))]
        void set_directDBfield([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// This is the get half of propertyValue. It has the same shape as directDBfield but is a
        /// separate member with its own DispId.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027079)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field);
        
        /// <summary>
        /// This is the put half of propertyValue. It sits just before Remove in slot order, so
        /// Remove always follows it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027079)))]
        void set_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Remove takes no key and acts on this subnet object itself. BelraVexSubnets.Remove and
        /// RemoveById act on a collection instead.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809365)))]
        void Remove();
    }
    
    /// <summary>
    /// This is the creatable class for a single subnet. Its signatures must match _BelraVexSubnet
    /// member for member.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("6240D79E-95D1-4B22-8D64-C870CF62CDA8")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class BelraVexSubnetClass : _BelraVexSubnet, BelraVexSubnet {
        
        #region Wrappers for IDL accessor: '_BelraVexSubnet.fieldType'
        /// <summary>
        /// Mirrors get_fieldType for a subnet, keeping its DispId.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027082)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern VBA.VbVarType get_fieldType([System.Runtime.InteropServices.InAttribute()] int Index);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexSubnet.fieldValue'
        /// <summary>
        /// Mirrors the subnet's get_fieldValue. A VT_EMPTY result arrives as null.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027081)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexSubnet.fieldValue'
        /// <summary>
        /// Mirrors the subnet's set_fieldValue, with Index first and the value last.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027081)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_fieldValue([System.Runtime.InteropServices.InAttribute()] int Index, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexSubnet.directDBfield'
        /// <summary>
        /// Mirrors get_directDBfield for a subnet.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027080)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_directDBfield([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexSubnet.directDBfield'
        /// <summary>
        /// Mirrors set_directDBfield for a subnet, sending both arguments as VARIANTs.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027080)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_directDBfield([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexSubnet.propertyValue'
        /// <summary>
        /// Mirrors the subnet's get_propertyValue. The boxed result's CLR type follows the VARIANT
        /// type returned.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027079)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern object get_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexSubnet.propertyValue'
        /// <summary>
        /// Mirrors the subnet's set_propertyValue.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027079)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern void set_propertyValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object @field, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        #endregion
        
        /// <summary>
        /// Mirrors the keyless Remove. This call does not release the wrapper the caller holds;
        /// dropping that reference still needs Marshal.ReleaseComObject or finalization.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809365)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void Remove();
    }
    
    /// <summary>
    /// new BelraVexSubnets() creates BelraVexSubnetsClass through this CoClass link.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1E5AEA96-F7B8-4F22-809D-CA326B6634FC")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4304)))]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(BelraVexSubnetsClass))]
    public interface BelraVexSubnets : _BelraVexSubnets {
    }
    
    /// <summary>
    /// The dual interface of the subnet collection, with seven members in slot order: AddObject,
    /// get_itemById, get_itemBySubnetId, Add, Remove, RemoveById and RemoveAll.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1E5AEA96-F7B8-4F22-809D-CA326B6634FC")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(2)))]
    public interface _BelraVexSubnets {
        
        /// <summary>
        /// AddObject uses DispId 1610809357, the same number as _BelraVexScan.Launch. DispIds are only
        /// unique within one interface, so this is not a clash.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809357)))]
        void AddObject([System.Runtime.InteropServices.InAttribute()] int id);
        
        /// <summary>
        /// Looks a subnet up by id and returns a typed BelraVexSubnet wrapper, or null when the
        /// component returns a null pointer. get_itemBySubnetId also takes an int, so passing one
        /// key where the other is meant compiles without complaint.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027074)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        BelraVexSubnet get_itemById([System.Runtime.InteropServices.InAttribute()] int id);
        
        /// <summary>
        /// Looks a subnet up by an int named subnetId, the same name that Add uses for its second
        /// parameter, and returns a typed wrapper, or null for a null pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027073)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        BelraVexSubnet get_itemBySubnetId([System.Runtime.InteropServices.InAttribute()] int subnetId);
        
        /// <summary>
        /// Returns the new subnet's wrapper, built from a BSTR Name, an int subnetId and
        /// cannotBeUsed sent as a VARIANT_BOOL, where true becomes -1.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809358)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        BelraVexSubnet Add([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [System.Runtime.InteropServices.InAttribute()] int subnetId, [System.Runtime.InteropServices.InAttribute()] bool cannotBeUsed);
        
        /// <summary>
        /// Passing an int boxes it as VT_I4, so Remove(5) and RemoveById(5) send different argument
        /// types. The component may therefore treat the two calls differently.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809359)))]
        void Remove([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object element);
        
        /// <summary>
        /// Removes by a plain int id, the same kind of key that get_itemById takes.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809360)))]
        void RemoveById([System.Runtime.InteropServices.InAttribute()] int id);
        
        /// <summary>
        /// Takes no arguments and reports no count; a normal return or an exception is all the
        /// caller sees.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809361)))]
        void RemoveAll();
    }
    
    /// <summary>
    /// This is the creatable subnet collection class. Its member order does not affect calls, but
    /// each signature must match _BelraVexSubnets.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1E5AEA96-F7B8-4F22-809D-CA326B6634FC")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class BelraVexSubnetsClass : _BelraVexSubnets, BelraVexSubnets {
        
        /// <summary>
        /// Mirrors AddObject, which passes an int id and returns nothing.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809357)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void AddObject([System.Runtime.InteropServices.InAttribute()] int id);
        
        #region Wrappers for IDL accessor: '_BelraVexSubnets.itemById'
        /// <summary>
        /// Mirrors get_itemById, returning a typed BelraVexSubnet wrapper.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027074)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern BelraVexSubnet get_itemById([System.Runtime.InteropServices.InAttribute()] int id);
        #endregion
        
        #region Wrappers for IDL accessor: '_BelraVexSubnets.itemBySubnetId'
        /// <summary>
        /// Mirrors get_itemBySubnetId, with the same Interface return marshalling as get_itemById.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1745027073)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        public virtual extern BelraVexSubnet get_itemBySubnetId([System.Runtime.InteropServices.InAttribute()] int subnetId);
        #endregion
        
        /// <summary>
        /// Mirrors Add. Name crosses as a BSTR allocated for the call and freed afterwards.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809358)))]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern BelraVexSubnet Add([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [System.Runtime.InteropServices.InAttribute()] int subnetId, [System.Runtime.InteropServices.InAttribute()] bool cannotBeUsed);
        
        /// <summary>
        /// Mirrors Remove, taking a VARIANT element.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809359)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void Remove([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object element);
        
        /// <summary>
        /// Mirrors RemoveById, taking an int id.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809360)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void RemoveById([System.Runtime.InteropServices.InAttribute()] int id);
        
        /// <summary>
        /// Mirrors RemoveAll, the last member of the class and of the interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(((int)(1610809361)))]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        public virtual extern void RemoveAll();
    }
}
