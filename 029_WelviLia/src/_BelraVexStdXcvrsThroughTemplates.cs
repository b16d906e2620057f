/*
 * Declares COM interfaces that .NET code calls through runtime-callable wrappers: a
 * BelraVexStdXcvr collection with a default indexer, subnet and template item types, and a
 * collection type for each. Item interfaces expose field and property accessors as get/set pairs
 * that share one DispId. Collection interfaces return item interfaces from their lookup and add
 * calls. Arguments typed object are marshaled as VARIANTs and strings as BSTRs.
 */
namespace WelviLia
{
	using System;
	using System.Runtime.InteropServices;
	
	/// <summary>
	/// Because the interface is ComImport and dual, its members must be declared in the same order
	/// as the COM vtable slots; reordering or inserting a member would send early-bound calls to
	/// the wrong slot.
	/// </summary>
	[Guid("84A0C957-F6CA-4AE9-B71E-E56F125F4A20")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	[ComImport()]
	public interface _BelraVexStdXcvrs
	{
		/// <summary>
		/// DispId 0 is the COM default member, so late-bound callers can index the collection
		/// directly; the element key crosses as a VARIANT.
		/// </summary>
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		BelraVexStdXcvr get_item([MarshalAs(UnmanagedType.Struct)] [In] object element);
	}
	
	[ComImport()]
	[Guid("AA581980-1A0D-4C47-96DA-86348ED630DC")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _BelraVexSubnet
	{
		/// <summary>
		/// Reports the type of the field at Index as a VbVarType value, not as a VARIANT.
		/// </summary>
		[DispId(0x6803000A)]
		VBA.VbVarType get_fieldType([In] int Index);
		
		/// <summary>
		/// This getter and the setter below share one DispId, which is how COM expresses an indexed
		/// property with get and put accessors; p1 carries the new value.
		/// </summary>
		[DispId(0x68030009)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object get_fieldValue([In] int Index);
		
		[DispId(0x68030009)]
		void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
		
		/// <summary>
		/// Unlike fieldValue, directDBfield and propertyValue take their key as a VARIANT rather
		/// than an int.
		/// </summary>
		[DispId(0x68030008)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object get_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field);
		
		[DispId(0x68030008)]
		void set_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
		
		[DispId(0x68030007)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);
		
		[DispId(0x68030007)]
		void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
		
		[DispId(0x60030015)]
		void Remove();
	}
	
	[ComImport()]
	[Guid("489ADC37-2826-45C0-80BF-BBC27D20167F")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _BelraVexSubnets
	{
		/// <summary>
		/// The two lookups below take different keys, id and subnetId, and both return the item
		/// interface rather than a VARIANT.
		/// </summary>
		[DispId(0x6003000D)]
		void AddObject([In] int id);
		
		[DispId(0x68030002)]
		[return: MarshalAs(UnmanagedType.Interface)]
		BelraVexSubnet get_itemById([In] int id);
		
		[DispId(0x68030001)]
		[return: MarshalAs(UnmanagedType.Interface)]
		BelraVexSubnet get_itemBySubnetId([In] int subnetId);
		
		/// <summary>
		/// In a COM interface, bool marshals by default as VARIANT_BOOL.
		/// </summary>
		[DispId(0x6003000E)]
		[return: MarshalAs(UnmanagedType.Interface)]
		BelraVexSubnet Add([In] [MarshalAs(UnmanagedType.BStr)] string Name, [In] int subnetId, [In] bool cannotBeUsed);
		
		[DispId(0x6003000F)]
		void Remove([In] [MarshalAs(UnmanagedType.Struct)] object element);
		
		[DispId(0x60030010)]
		void RemoveById([In] int id);
		
		[DispId(0x60030011)]
		void RemoveAll();
	}
	
	[ComImport()]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	[Guid("1D99D821-8C5B-4C9F-A913-FD2FF0A6D53E")]
	public interface _BelraVexTemplate
	{
		/// <summary>
		/// This interface has the same accessor layout as the subnet item but different DispId
		/// values, so each must match its own type library entry.
		/// </summary>
		[DispId(0x68030027)]
		VBA.VbVarType get_fieldType([In] int Index);
		
		[DispId(0x68030026)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object get_fieldValue([In] int Index);
		
		[DispId(0x68030026)]
		void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
		
		[DispId(0x68030025)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object get_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field);
		
		[DispId(0x68030025)]
		void set_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
		
		[DispId(0x68030024)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);
		
		[DispId(0x68030024)]
		void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
		
		[DispId(0x60030032)]
		void Remove();
	}
	
	[Guid("25B05AF8-6AFB-420D-B9EC-DA95B5E56E95")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	[ComImport()]
	public interface _BelraVexTemplates
	{
		[DispId(0x6003001B)]
		void AddObject([In] int id);
		
		[DispId(0x68030010)]
		[return: MarshalAs(UnmanagedType.Interface)]
		BelraVexTemplate get_itemById([In] int id);
		
		/// <summary>
		/// programId is marshaled as a BSTR, so a null string reaches the COM side as a null BSTR.
		/// </summary>
		[DispId(0x6803000F)]
		[return: MarshalAs(UnmanagedType.Interface)]
		BelraVexTemplate get_itemByProgramID([In] [MarshalAs(UnmanagedType.BStr)] string programId);
		
		[DispId(0x6003001C)]
		[return: MarshalAs(UnmanagedType.Interface)]
		BelraVexTemplate AddTemplateFromXif([In] [MarshalAs(UnmanagedType.BStr)] string Name, [In] [MarshalAs(UnmanagedType.BStr)] string xifFullPathName);
		
		[DispId(0x6003001D)]
		void Remove([In] [MarshalAs(UnmanagedType.Struct)] object element);
		
		[DispId(0x6003001E)]
		void RemoveById([In] int id);
		
		[DispId(0x6003001F)]
		void RemoveAll();
	}
}
