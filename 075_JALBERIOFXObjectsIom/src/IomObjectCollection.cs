namespace JALBERIO.FX.Objects.Iom
{
    /// <summary>
    /// Represents a strongly typed list within a designated Iom.
    /// </summary>
    public class IomObjectCollection : System.Collections.ObjectModel.Collection<IomObject>
    {
        /// <summary>
        /// Adds nothing beyond the base Collection&lt;T&gt; behaviour.
        /// </summary>
        public IomObjectCollection()
            : base()
        {

        }

    }
}
