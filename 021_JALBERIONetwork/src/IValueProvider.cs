namespace JALBERIO.Network
{
    /// <summary>
    /// Blocking counterpart to IAsynchValueProvider.
    /// </summary>
    public interface IValueProvider
    {
        /// <summary>
        /// Gets the value whose item's descriptor is specified in the parameters, depending of the
        /// VarType property of the item. If the VarType is called on a Structured variable
        /// it has to recursively call the function for each of the fields.
        /// Returns the IJCIValue built on the basis of the received information
        /// </summary>
        /// <param name="baseItem"> item of which we have to get the value
        /// </param>
        /// <returns> IJCIValue built on the basis of the received information
        /// </returns>
        IJCIValue getBaseItemValue(IBaseItem baseItem);

        /// <summary>
        /// Sets the value whose item's descriptor is specified in the parameters, depending of the
        /// VarType property of the item. If the VarType is called on a Structured variable
        /// it has to recursively call the function for each of the fields
        /// </summary>
        /// <param name="baseItem"> item of which we have to set the value
        /// </param>
        /// <param name="newValue">new value to be set
        /// </param>
        void setBaseItemValue(IBaseItem baseItem, IJCIValue newValue);
    }
}
