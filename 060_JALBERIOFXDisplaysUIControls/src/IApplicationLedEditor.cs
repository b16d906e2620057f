using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Leds;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Thisnterface is exposed by the controls able to handle an <see cref="IApplicationLed"/> in its
    /// completeness.
    /// </summary>
    public interface IApplicationLedEditor : IEditor, System.ComponentModel.ISupportInitialize, IContentReplace
    {
        #region Action members
        #region Information members 

        #region Action members 

        /// <summary>
        /// This method is used to refresh user Interface contents.
        /// </summary>
        /// <param name="application">The <see cref="IDisplayApplication"/>we are editing.</param>
        void SetContents(IDisplayApplication application);

        #region Property members 
			
        /// <summary>
        /// Gets / Sets the <see cref="IApplicationLed"/>.
        /// </summary>
        IApplicationLed ApplicationLed
        {
            // Setting the LED replaces the association being edited. SourceChanged reports
            // association changes made by the user.
            get;
            set;
        }
		
        #endregion
		
        #endregion

        #region Events 

        /// <summary>
        /// Raised when association of the led changes.
        /// </summary>
        event System.EventHandler SourceChanged;

		
        #endregion 

        #endregion
        /// <summary>
        /// This method is used to change user interface label containing led association name.
        /// </summary>
        void UpdateAssociationText();

        #endregion
    }
}
