namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine
{
	/// <summary>
	/// Define action call to the next tab
	/// </summary>
	public enum eTabModel
	{
		/// <summary>
		/// Tells the host which action the wizard finished with, and so which result interface to
		/// cast to.
		/// </summary>
		Unknown = -1,
		Standard = 0, // Standard Express+ Process. Go back to standard wizard.
		ApplicationFromTemplate = 1,	// Create Application from Template. Return information in ApplicationFromTemplateResult
		NewTemplate = 2, // create a new template. Return CreateTemplateResult
        /// <summary>
        /// Settings step; returns AppWizardsSettingsResult.
        /// </summary>
        RegisterTemplate = 3
	}
}
