/*
 * Declares COM coclass wrappers for LonMark objects, LonTalk parameters, message tags, network
 * variables and NV connections, plus collections of them. Every method is extern with no body, so
 * the runtime forwards each call to the COM object that `new` creates from the class's Guid.
 * ClassInterfaceType.None means callers reach members only through the two interfaces each class
 * lists. The record classes share indexed properties written as get_/set_ pairs on one DispId,
 * while each collection adds items with AddObject and returns them with get_itemById. The CS1591
 * warning about undocumented public members is turned off here and restored at the end.
 */
#pragma warning disable CS1591

namespace WelviLia
{
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Classe BelraVexLonMarkObjectClass
    /// </summary>
    [ComImport()]
    [Guid("603E8129-113D-4CFC-8785-CB939B902E8F")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexLonMarkObjectClass : BelraVexLonMarkObject, _BelraVexLonMarkObject
    {
        
        #region Membres d'instance publics
        
        /// <summary>
        /// get_fieldType returns a VBA.VbVarType code for the field at Index, which tells the
        /// caller the variant type of that field before it reads or writes it through fieldValue.
        /// </summary>
        [DispId(1745027091)]
        public virtual extern VBA.VbVarType get_fieldType([In()] int Index);
        
        /// <summary>
        /// get_fieldValue and set_fieldValue carry the same DispId, so IDispatch treats them as the
        /// read and write halves of one indexed property keyed by Index. MarshalAs Struct makes the
        /// value cross as a VARIANT.
        /// </summary>
        [DispId(1745027090)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In()] int Index);
        
        /// <summary>
        /// The assigned value is the last parameter p1, after the index, as in every setter in this
        /// document; swapping the order would break the propput call shape.
        /// </summary>
        [DispId(1745027090)]
        public virtual extern void set_fieldValue(
                        [In()] int Index, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        /// <summary>
        /// directDBfield is keyed by a VARIANT rather than an int, so the field key crosses in
        /// whatever variant form the caller supplies, and the result comes back as a VARIANT too.
        /// </summary>
        [DispId(1745027089)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field);
        
        /// <summary>
        /// This setter must keep the getter's DispId; if the two differed, dispatch callers would
        /// see two separate members instead of one readable and writable property.
        /// </summary>
        [DispId(1745027089)]
        public virtual extern void set_directDBfield(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        /// <summary>
        /// propertyValue has the same VARIANT-keyed get/set shape as directDBfield, but under its
        /// own DispId.
        /// </summary>
        [DispId(1745027088)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field);
        
        [DispId(1745027088)]
        public virtual extern void set_propertyValue(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        /// <summary>
        /// get_sendCommand is a read-only indexed property. Given an eBelraVexObjectCde value, it
        /// returns a BelraVexLMObjectStatus marshalled as an interface pointer, and it has no
        /// matching setter.
        /// </summary>
        [DispId(1745027072)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexLMObjectStatus get_sendCommand([In()] eBelraVexObjectCde command);
        #endregion
    }
    
    /// <summary>
    /// Classe BelraVexLonTalkParamsClass
    /// </summary>
    [ComImport()]
    [Guid("DFBCDA04-264A-4F69-BE76-6F7B7CAC54A5")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexLonTalkParamsClass : BelraVexLonTalkParams, _BelraVexLonTalkParams
    {
        
        #region Membres d'instance publics
        
        /// <summary>
        /// The three LonTalk timer getters each take an int and return an int. This class declares
        /// no setters for them, so it offers no way to write these values.
        /// </summary>
        [DispId(1745027080)]
        public virtual extern int get_nonGroupTimerValue([In()] int value);
        
        /// <summary>
        /// The timer DispIds step down by three (…80, …77, …74) rather than by one. Each must match
        /// its interface entry exactly, or a dispatch call lands on another member.
        /// </summary>
        [DispId(1745027077)]
        public virtual extern int get_transmitTimerValue([In()] int value);
        
        [DispId(1745027074)]
        public virtual extern int get_repeatTimerValue([In()] int value);
        #endregion
    }
    
    /// <summary>
    /// Classe BelraVexLonmarkObjectsClass
    /// </summary>
    [ComImport()]
    [Guid("827FD720-EC8F-4C14-8445-D6B591D2E826")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexLonmarkObjectsClass : BelraVexLonmarkObjects, _BelraVexLonmarkObjects
    {
        
        #region Membres d'instance publics
        
        /// <summary>
        /// AddObject uses DispId 1610809356 here and in BelraVexMessageTagsClass, but 1610809361 and
        /// 1610809357 in the other collections. The numbers are per interface and are not
        /// interchangeable.
        /// </summary>
        [DispId(1610809356)]
        public virtual extern void AddObject([In()] int id);
        
        /// <summary>
        /// Looks up an element by its int id and returns it as a BelraVexLonMarkObject interface
        /// pointer.
        /// </summary>
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexLonMarkObject get_itemById([In()] int id);
        #endregion
    }
    
    /// <summary>
    /// Classe BelraVexMessageTagClass
    /// </summary>
    [ComImport()]
    [Guid("87AC849E-CAE2-45BD-BFEC-125C57EE2DAA")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexMessageTagClass : BelraVexMessageTag, _BelraVexMessageTag
    {
        
        #region Membres d'instance publics
        
        /// <summary>
        /// Message tags carry the same four indexed properties as LonMark objects, but under
        /// DispIds …85 to …82, so matching signatures do not make the two declarations
        /// interchangeable.
        /// </summary>
        [DispId(1745027085)]
        public virtual extern VBA.VbVarType get_fieldType([In()] int Index);
        
        [DispId(1745027084)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In()] int Index);
        
        [DispId(1745027084)]
        public virtual extern void set_fieldValue(
                        [In()] int Index, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        [DispId(1745027083)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field);
        
        [DispId(1745027083)]
        public virtual extern void set_directDBfield(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        [DispId(1745027082)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field);
        
        [DispId(1745027082)]
        public virtual extern void set_propertyValue(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        #endregion
    }
    
    /// <summary>
    /// Classe BelraVexMessageTagsClass
    /// </summary>
    [ComImport()]
    [Guid("E5FA564A-8E0E-424E-8260-49A92CA631A4")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexMessageTagsClass : BelraVexMessageTags, _BelraVexMessageTags
    {
        
        #region Membres d'instance publics
        
        [DispId(1610809356)]
        public virtual extern void AddObject([In()] int id);
        
        /// <summary>
        /// Returns the tag for the given int id, typed as BelraVexMessageTag and marshalled as an
        /// interface pointer.
        /// </summary>
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexMessageTag get_itemById([In()] int id);
        #endregion
    }
    
    /// <summary>
    /// Classe BelraVexNetworkVariableClass
    /// </summary>
    [ComImport()]
    [Guid("95E89444-EF57-43ED-A296-E264661BF241")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexNetworkVariableClass : BelraVexNetworkVariable, _BelraVexNetworkVariable
    {
        
        #region Membres d'instance publics
        
        /// <summary>
        /// Network variables repeat the four-property pattern at DispIds …133 to …130, then add
        /// their own removal, type-change and DS members.
        /// </summary>
        [DispId(1745027133)]
        public virtual extern VBA.VbVarType get_fieldType([In()] int Index);
        
        [DispId(1745027132)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In()] int Index);
        
        [DispId(1745027132)]
        public virtual extern void set_fieldValue(
                        [In()] int Index, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        [DispId(1745027131)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field);
        
        [DispId(1745027131)]
        public virtual extern void set_directDBfield(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        [DispId(1745027130)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field);
        
        [DispId(1745027130)]
        public virtual extern void set_propertyValue(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        /// <summary>
        /// Remove takes no argument, so it acts on this network variable itself, unlike the
        /// collection's Remove(object) and RemoveById(int).
        /// </summary>
        [DispId(1610809416)]
        public virtual extern void Remove();
        
        /// <summary>
        /// The new type is chosen by an int index, not by a VbVarType or another enum.
        /// </summary>
        [DispId(1610809417)]
        public virtual extern void ChangeType([In()] int newTypeIndex);
        
        /// <summary>
        /// DSMark receives all its properties packed into one VARIANT, vrProps, while DSUnmark
        /// below takes nothing.
        /// </summary>
        [DispId(1610809418)]
        public virtual extern void DSMark([MarshalAs(UnmanagedType.Struct)] [In()] object vrProps);
        
        [DispId(1610809419)]
        public virtual extern void DSUnmark();
        
        /// <summary>
        /// get_DSprop reads a VARIANT selected by an eBelraVexDSprop value.
        /// </summary>
        [DispId(1745027072)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_DSprop([In()] eBelraVexDSprop prop);
        
        /// <summary>
        /// DispId 1745027072 is shared with get_DSprop as one indexed property keyed by
        /// eBelraVexDSprop. On this class it does not clash with the collection getters that also use
        /// 1745027072, because DispIds are scoped per interface.
        /// </summary>
        [DispId(1745027072)]
        public virtual extern void set_DSprop(
                        [In()] eBelraVexDSprop prop, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        /// <summary>
        /// GetDSvalue hands back two results through ref parameters marked In and Out: value as a
        /// VARIANT and quality as eBelraVexQuality, both copied back into the caller's variables
        /// after the call, with mode choosing the reading. Because they are ref, the caller must
        /// assign both before calling.
        /// </summary>
        [DispId(1610809420)]
        public virtual extern void GetDSvalue(
                        [In()] eBelraVexDSValueMode mode, 
                        [In()] [Out()] [MarshalAs(UnmanagedType.Struct)] ref object value, 
                        [In()] [Out()] ref eBelraVexQuality quality);
        
        /// <summary>
        /// SetDSvalue is the one-way counterpart: it takes only the VARIANT value and no quality.
        /// </summary>
        [DispId(1610809421)]
        public virtual extern void SetDSvalue([MarshalAs(UnmanagedType.Struct)] [In()] object value);
        
        /// <summary>
        /// FetchWithEvent takes no arguments and returns nothing, so no fetched value comes back
        /// through this signature.
        /// </summary>
        [DispId(1610809422)]
        public virtual extern void FetchWithEvent();
        #endregion
    }
    
    /// <summary>
    /// Classe BelraVexNetworkVariablesClass
    /// </summary>
    [ComImport()]
    [Guid("9B8996F3-91A0-4FC4-AC03-CDD64877CE5E")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexNetworkVariablesClass : BelraVexNetworkVariables, _BelraVexNetworkVariables
    {
        
        #region Membres d'instance publics
        
        [DispId(1610809361)]
        public virtual extern void AddObject([In()] int id);
        
        /// <summary>
        /// Three getters return a BelraVexNetworkVariable by different int keys: id (…75), the
        /// Index of get_itemByLonIndex (…73) and selector (…72), each on its own DispId.
        /// </summary>
        [DispId(1745027075)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexNetworkVariable get_itemById([In()] int id);
        
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexNetworkVariable get_itemByLonIndex([In()] int Index);
        
        [DispId(1745027072)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexNetworkVariable get_itemBySelector([In()] int selector);
        
        /// <summary>
        /// Remove takes the element as a VARIANT, while RemoveById below takes only the int id.
        /// </summary>
        [DispId(1610809362)]
        public virtual extern void Remove([MarshalAs(UnmanagedType.Struct)] [In()] object element);
        
        [DispId(1610809363)]
        public virtual extern void RemoveById([In()] int id);
        #endregion
    }
    
    /// <summary>
    /// Classe BelraVexNvConnectionClass
    /// </summary>
    [ComImport()]
    [Guid("656505D1-607A-454D-8F7D-50F7E2DF48DE")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexNvConnectionClass : BelraVexNvConnection, _BelraVexNvConnection
    {
        
        #region Membres d'instance publics
        
        /// <summary>
        /// NV connections share the four-property pattern at DispIds …103 to …100.
        /// </summary>
        [DispId(1745027103)]
        public virtual extern VBA.VbVarType get_fieldType([In()] int Index);
        
        [DispId(1745027102)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In()] int Index);
        
        [DispId(1745027102)]
        public virtual extern void set_fieldValue(
                        [In()] int Index, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        [DispId(1745027101)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field);
        
        [DispId(1745027101)]
        public virtual extern void set_directDBfield(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        [DispId(1745027100)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field);
        
        [DispId(1745027100)]
        public virtual extern void set_propertyValue(
                        [MarshalAs(UnmanagedType.Struct)] [In()] object field, 
                        [MarshalAs(UnmanagedType.Struct)] [In()] object p1);
        
        /// <summary>
        /// PrepareForEdition, like RestoreChannelDefaults, Save and Remove further down, takes no
        /// arguments and returns nothing, so each acts on this connection object itself.
        /// </summary>
        [DispId(1610809386)]
        public virtual extern void PrepareForEdition();
        
        /// <summary>
        /// AddNv and RemoveNV pass the network variable as an interface pointer, whereas
        /// RemoveNvById identifies it only by its int id.
        /// </summary>
        [DispId(1610809387)]
        public virtual extern void AddNv([MarshalAs(UnmanagedType.Interface)] [In()] BelraVexNetworkVariable nv);
        
        [DispId(1610809388)]
        public virtual extern void RemoveNV([MarshalAs(UnmanagedType.Interface)] [In()] BelraVexNetworkVariable nv);
        
        [DispId(1610809389)]
        public virtual extern void RemoveNvById([In()] int id);
        
        [DispId(1610809390)]
        public virtual extern void RestoreChannelDefaults();
        
        /// <summary>
        /// get_nvHasSpecificSettings returns a bool for the network variable whose id is given.
        /// Only a getter exists for it.
        /// </summary>
        [DispId(1745027072)]
        public virtual extern bool get_nvHasSpecificSettings([In()] int idNetworkVariable);
        
        [DispId(1610809391)]
        public virtual extern void Save();
        
        [DispId(1610809392)]
        public virtual extern void Remove();
        #endregion
    }
    
    /// <summary>
    /// Classe BelraVexNvConnectionsClass
    /// </summary>
    [ComImport()]
    [Guid("700997FE-E4E3-449F-AF5A-4F87297DD8E9")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexNvConnectionsClass : BelraVexNvConnections, _BelraVexNvConnections
    {
        
        #region Membres d'instance publics
        
        [DispId(1610809357)]
        public virtual extern void AddObject([In()] int id);
        
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexNvConnection get_itemById([In()] int id);
        
        /// <summary>
        /// The element to remove crosses as a VARIANT. RemoveById takes the int id instead, and
        /// RemoveAll takes no argument at all.
        /// </summary>
        [DispId(1610809358)]
        public virtual extern void Remove([MarshalAs(UnmanagedType.Struct)] [In()] object element);
        
        [DispId(1610809359)]
        public virtual extern void RemoveById([In()] int id);
        
        [DispId(1610809360)]
        public virtual extern void RemoveAll();
        #endregion
    }
}
#pragma warning restore CS1591
