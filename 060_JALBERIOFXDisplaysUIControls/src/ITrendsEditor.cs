using System;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Trends;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Thisnterface is exposed by the controls able to handle an <see cref="IApplicationTrend"/> in its
    /// completeness.
    /// </summary>
    public interface ITrendsEditor : IEditor ,System.ComponentModel.ISupportInitialize
    {
        #region Action members
        #region Init members 
	
        #region Action members 

        /// <summary>
        /// This method is used to set trends contents.
        /// </summary>
        /// <param name="trends">The available <see cref="IApplicationTrend"/> to edit.</param>
        /// <param name="display">The <see cref="IDisplay"/> associated to the trend collection.</param>
        void SetContents(GenericSet<IApplicationTrend> trends, IDisplay display);

        #region Command handlers
		
        #region Action members 

        /// <summary>
        /// Gets the value that indicates if something is wrong with choosen options.
        /// </summary>
        bool HasErrors { get; }
        #endregion

        #endregion

        #endregion

        #region Information members 

        #endregion

        #endregion

        #endregion
    }
}
