namespace JALBERIO.FX.Objects.Iom
{
    using System.Collections.ObjectModel;

    /// <summary>
    /// Represents a collection of Attributes
    /// </summary>
    public class IomAttributeCollection : Collection<IomAttribute>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="IomAttributeCollection"/> class.
        /// </summary>
        public IomAttributeCollection()
        {
        }
    }
}
