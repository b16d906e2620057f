namespace JALBERIO.Common.Network.LON
{
    /// <summary>
    /// Values are the ASCII codes of the separator characters.
    /// </summary>
    public enum eSelfDocumentationSeparator
    {
        Manufacturer   = 0x23, // #, Used in self documentation of NV/CP for a LON device, to build the name of the item ex: AV-2#Value
        ProfileDefined = 0x7C,  // |, Used in self documentation of NV/CP for a LON device, to build the name of the item ex: AV-2|DAT|sAV-2/Value|sAV-2/Value
    }
}
