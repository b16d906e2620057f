namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Offers methods to asks the Display module to deliver builders to create any sort of <see cref="IDisplayApplication"/> compatible items.
    /// This interface is used by <see cref="IDisplayApplication"/> so please check the <see cref="IDisplayApplication"/> interface for further
    /// details.
    /// </summary>
    public interface IBuildersPool
    {
        /// <summary>
        /// Gets a builder of a specific type.
        /// </summary>
        /// <typeparam name="T">The type of the builder</typeparam>
        /// <returns>The builder of type T</returns>
		T GetBuilder<T> ( ) where T : IBuilder;
    }
}
