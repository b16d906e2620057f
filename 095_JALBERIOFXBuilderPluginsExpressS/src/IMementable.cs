using System.Linq;


namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// An Interface that defines the methods to implement the Memento pattern.
    /// </summary>
    /// <typeparam name="TState">The state to be memorized.</typeparam>
    public interface IMementable<TState>
    {
        /// <summary>
        /// Returns a Memento containing all the internal state of the originator that should be saved
        /// </summary>
        /// <returns>The Memento</returns>
        Memento<TState> SaveMemento();

        /// <summary>
        /// Restore the internal state of the originetor from the Memento
        /// </summary>
        /// <param name="memento">The Memento to be used to restore the state</param>
        void RestoreMemento(Memento<TState> memento);
    }
}
