namespace JALBERIO.Network
{
    /// <summary>
    /// A typed value that keeps its raw bytes next to its text and numeric forms.
    /// </summary>
    public interface IJCIValue
    {
        string ToString();
        /// <summary>
        /// Numeric view of the value; how non-numeric categories convert depends on the
        /// implementation.
        /// </summary>
        double ToNumeric();

        /// <summary>
        /// A two-dimensional table of text describing the value; its layout is not fixed here.
        /// </summary>
        string [,] Details
        {
            get;
        }

        /// <summary>
        /// The bytes as exchanged with the device, and what IJCIType.createInstance(byte[]) takes
        /// back.
        /// </summary>
        byte[] rawData
        {
            get;
        }

        /// <summary>
        /// This property returns the type of the value.
        /// </summary>
        IJCIType VarType
        {
            get;
        }

        // STRUCTURED 

        /// <summary>
        /// This method is used to get the field given its index in the set of the structure's fields
        /// </summary>
        /// <param name="index">the index of the field</param>
        /// <returns>the field</returns>
        IJCIValue getField(int index);

        /// <summary>
        /// This property returns the number of the fields included in the structure
        /// </summary>
        int fieldsCount
        {
            get;
        }

        /// <summary>
        /// This property gets/sets the unit of value
        /// </summary>
        int Units
        {
            get;
            set;
        }
    }
}
