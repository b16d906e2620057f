namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Default, minimum and maximum values for one unit id; MinValue is expected not to exceed
    /// MaxValue.
    /// </summary>
    public interface IUnitDependentValues
    {
        /// <summary>
        /// The unit-dependent item ID
        /// </summary>
        int UnitID { get; }

        /// <summary>
        /// Default value for this unit-dependent item
        /// </summary>
        float DefaultValue { get;}

        /// <summary>
        /// Minimum value for this unit-dependent item
        /// </summary>
        float MinValue { get;}

        /// <summary>
        /// Maximum value for this unit-dependent item
        /// </summary>
        float MaxValue { get;}
    }
}
