using System;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Implemented by the backend of user interface control like <see cref="CustomPanel"/>, that are able to
    /// manage a <see cref="IPoint"/> implementation.
    /// </summary>
    interface IPointElement
    {
        #region In/out members

        #region Command members
		
        #endregion

        #region Information members

        #region Event state members 
		
        #endregion
		
		
        #region Property members with control member support
			

        #endregion
        #region Property members 
		
        /// <summary>
        /// Gets the <see cref="IPoint"/> associated with an user interface component.
        /// </summary>
        IPoint AssociatedPoint
        {
            // This is the point that the element shows on the surface.
            get;
        }

        #endregion
        #endregion

        #region Action members

        #region Command members 
		
        /// <summary>
        /// Informs an user interface component that the associated <see cref="IPoint"/> is changed.
        /// </summary>
        void UpdatePointAssociation();

        #endregion
		
        #endregion

        #endregion
    }
}
