using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This is an interface exposed by user controls able to handle languages.
    /// </summary>
    public interface ILanguagesEditor : IEditor ,System.ComponentModel.ISupportInitialize
    {
        #region Action members
        #region Information members 
        #region Init members
		
        #region Action members 

        /// <summary>
        /// This method is used to set the <see cref="IApplicationLanguages "/> to work on.
        /// </summary>
        /// <param name="languages">The cntainer of all languages used in the application.</param>
        void SetLanguages(IApplicationLanguages languages);

        /// <summary>
        /// This method is used to initialize languages editor.
        /// </summary>
        /// <param name="displayApplication">The <see cref="IDisplayApplication"/> being edited.</param>
        /// <param name="languages">The <see cref="IApplicationLanguages"/> instance containing available languages.</param>
        void SetContent(IDisplayApplication displayApplication, IApplicationLanguages languages);
			
        #endregion

        #endregion

        #endregion

        #endregion
    }
}
