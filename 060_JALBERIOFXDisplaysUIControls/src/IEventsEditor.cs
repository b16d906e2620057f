using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Events;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This interface is exposed by the controls able to handle application events.
    /// </summary>
    public interface IEventsEditor : IEditor, System.ComponentModel.ISupportInitialize
    {
        /// <summary>
        /// This method is used to set events contents.
        /// </summary>
        /// <param name="events">The available <see cref="IApplicationLogicEvent"/> to edit.</param>
        /// <param name="passwordLevels">The <see cref="ILevel"/> instances available in the application.</param>
        /// <param name="display">The <see cref="IDisplay"/> associated to the event collection.</param>
        void SetContents(GenericSet<IApplicationLogicEvent> events, GenericSet<ILevel> passwordLevels, IDisplay display);

        /// <summary>
        /// This method is used to syncronize account levels.
        /// </summary>
        void SyncronizeAccountLevels();

        /// <summary>
        /// Gets the value that indicates if something is wrong with choosen options.
        /// </summary>
        bool HasErrors { get; }
    }
}
