using JALBERIO.Common;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// A structure that allows for returning a particular IBuilder.
    /// </summary>
    public interface IBuildersPool
    {
        /// <summary>
        /// Returns the builder that can create objects of type <typeparamref name="T"/>
        /// </summary>
        /// <typeparam name="T">A type that derives from IBuilder</typeparam>
        T GetBuilder<T>() where T : IBuilder;
    }
}
