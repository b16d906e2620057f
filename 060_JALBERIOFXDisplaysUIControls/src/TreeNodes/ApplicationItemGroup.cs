namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// Icons of different <see cref="ApplicationItemGroup"/> implemented.
    /// </summary>
    public enum GroupTypeIcon
    {
        /// <summary>
        /// These numbers line up with ApplicationItemGroup only for the first three members, so
        /// they cannot be cast between the two enums.
        /// </summary>
        VolatileInputs = 0, 
        PermanentInputs, 
        Outputs, 
        Fields,
    }
    /// <summary>
    /// Defines the type of point groups .
    /// </summary>
    /// <remarks>
    /// This can be used to identify the meaning of a certain <see cref="IApplicationItem"/> in
    /// ther  outer world. We distinguish several item types depending on its behavior and connections
    /// to the output world.
    /// </remarks>
    public enum ApplicationItemGroup
    {
        VolatileInputs = 0, 
        PermanentInputs, 
        Outputs,
        /// <summary>
        /// ObjectOutputs and Device have no matching GroupTypeIcon member.
        /// </summary>
        ObjectOutputs,
        Device,
    }
}
