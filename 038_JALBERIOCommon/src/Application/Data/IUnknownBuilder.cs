namespace JALBERIO.Common.Application.Data
{
    /// <summary>
    /// Interface for builders that can be compared to the builders used in our Unknown-Builder concept presented in (1).
    /// It describes the functionallity that a builder that is used as Unknown-Builder has to provide. This concept
    /// adds that a builder has also to provide a container / is able to build a builder tree that is equivalent to
    /// the builder tree in (1).
    /// 
    /// (1) "Pattern: Builder using an unknown aggregated Builder"
    /// </summary>
    public interface IUnknownBuilder
    {
        /// <summary>
        /// Obtains a more specific builder interface from this builder; T must itself be a builder.
        /// </summary>
        T QueryInterface<T>() where T : class, IUnknownBuilder;
        /// <summary>
        /// Places this builder inside a composite builder tree; Container returns that parent.
        /// </summary>
        void SetContainer(ICompositeBuilder oCompositeBuilder);
        ICompositeBuilder Container();
    }
}
