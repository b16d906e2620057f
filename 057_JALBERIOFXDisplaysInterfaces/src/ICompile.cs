namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents an object that provides compilation informations (offset or id) of a particular display item.
    /// </summary>
    public interface ICompile
    {
        /// <summary>
        /// Gets offset of the given type related to this item
        /// </summary>
        /// <param name="type"> Type of DB table</param>
        /// <returns>The offset in that table</returns>
        string GetOffset(DBTableTypeEnum type);
        
        /// <summary>
        /// tells the item its offset in the given type of DB.
        /// </summary>
        /// <param name="type">The DB table.</param>
        /// <param name="offset">The offset.</param>
        void SetOffset(DBTableTypeEnum type, string offset);

    }
}
