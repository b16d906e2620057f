using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Interface that defines a connectable target
    /// </summary>
    public interface ITarget : IConnectionItem
    {
        /// <summary>
        /// Gets or sets the source for this target
        /// </summary>
        ISource Source { get; set; }

        /// <summary>
        /// Returns or sets the list of the all-inclusive compatible types
        /// It includes also the convertible and mirror types
        /// </summary>
        ITypeInfoList CompatibleList { get; set; }

        /// <summary>
        /// Return a compatibility list of types for this target depending on the content of the source
        /// </summary>
        /// <returns></returns>
        ITypeInfoList GetCalculatedCompatibilityList();

    }
}
