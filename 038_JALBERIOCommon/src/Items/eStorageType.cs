namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Tells whether an item's value is kept only in memory or in permanent storage.
    /// </summary>
    public enum eStorageType
    {
        Volatile,
        Permanent,

        // Members the callers use under these names.
        ST_CP = 4,
        ST_VOLATILE = 5,
    }
}
