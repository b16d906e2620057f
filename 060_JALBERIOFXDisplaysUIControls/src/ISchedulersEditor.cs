using System;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Schedulers;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Thisnterface is exposed by the controls able to handle an <see cref="IApplicationScheduler"/> in its
    /// completeness.
    /// </summary>
    public interface ISchedulersEditor : IEditor, System.ComponentModel.ISupportInitialize
    {
        #region Action members
        #region Information members 

        #region Action members
	
        /// <summary>
        /// This method is used to set schedulers contents.
        /// </summary>
        /// <param name="schedulers">The available <see cref="IApplicationScheduler"/> to edit.</param>
        /// <param name="passwordLevels">The <see cref="ILevel"/> instances available in the  application.</param>
        /// <param name="display">The <see cref="IDisplay"/> associated to the scheduler collection.</param>
        void SetContents(GenericSet<IApplicationScheduler> schedulers, GenericSet<ILevel> passwordLevels, IDisplay display);

        #region Action members 

        /// <summary>
        /// Raised when the user select another scheduler in the collection.
        /// </summary>
        event System.EventHandler SchedulersSelectionChanged;
        #region Action members 

        /// <summary>
        /// This method is used to syncronize combobox values with single scheduler account levels.
        /// </summary>
        void SyncronizeAccountLevels();

        /// <summary>
        /// Gets the value that indicates if something is wrong with choosen options.
        /// </summary>
        bool HasErrors { get; }
        #endregion
		
        /// <summary>
        /// This method is used to validate all schedulers.
        /// </summary>
        void EndEdit();
        #endregion

        #endregion

        #endregion

        #endregion
    }
}
