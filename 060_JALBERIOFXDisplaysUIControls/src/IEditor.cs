namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Exposes default behavior to all the controls accepted  by the <see cref="ContainerForm "/> class.
    /// </summary>
    public interface IEditor : System.ComponentModel.ISupportInitialize
    {
        #region Action members

        #region Information/Sata members 

        #region Property members with reference member support
			
        /// <summary>
        /// Gets/Sets the UI component visibility state.
        /// </summary>
        bool Visible
        {
            // This mirrors the Control.Visible member, so a control can satisfy it directly.
            get;
            set;
        }

        /// <summary>
        /// Gets/Sets the UI component enabled state.
        /// </summary>
        bool Enabled
        {
            get;
            set;
        }

        #endregion

        #endregion

        #endregion

    }
}
