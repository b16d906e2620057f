using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Objects.Items
{
    /// <summary>
    /// Attribute that has a float range and a typed value getter.
    /// </summary>
    public interface IStandardAttribute : IAttribute
    {
        #region Methods

        /// <summary>
        /// The range is exposed as floats.
        /// </summary>
        float Min { get; }
        float Max { get; }
        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <typeparam name="T">T parameter</typeparam>
        /// <returns></returns>
        T GetValue<T>();
        #endregion
    }
}
