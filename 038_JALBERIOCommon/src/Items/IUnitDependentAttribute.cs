namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Interface that defines a unit-dependent attribute
    /// </summary>
    public interface IUnitDependentAttribute : IAttribute
    {
        /// <summary>
        /// Return the dependency table  
        /// </summary>
        /// <returns></returns>
        IUnitDependentValues GetUnitDependentValues(int nUnitID);

        /// <summary>
        /// True for enumerations, false for units of measures
        /// </summary>
        bool IsDifferential { get; }
    }
}
