using System;
using JALBERIO.FX.Displays.UI.Controls;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Represent logic to handle trends edition
    /// </summary>
    internal class TrendsPresenter : PresenterBase
    {
        private ITrendsEditor mEditor;
        private IDisplayApplication mApplication;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="displayApplication">Reference to Display Application Model</param>
        /// <param name="editor">Reference to view</param>
        public TrendsPresenter( IDisplayApplication displayApplication, ITrendsEditor editor )
        {
            // Both arguments are checked before any field is set, so a null editor never leaves a
            // half-built presenter.
            if ( editor == null ) throw new ArgumentNullException( "editor", "Parameter cannot be null." );
            if( displayApplication == null ) throw new ArgumentNullException( "displayApplication", "Parameter cannot be null." );            
            
            this.mEditor = editor;
            this.mApplication = displayApplication;
            // The editor is filled once on construction even when there are no trends.
            editor.SetContents( displayApplication.ApplicationTrends, displayApplication.Display );
        }

        /// <summary>
        /// Gets whether editor contains invalid values
        /// </summary>
        public override bool HasErrors
        {
            get { return this.mEditor.HasErrors; }
        }

        /// <summary>
        /// Gets the name of this section
        /// </summary>
        public override string Name
        {
            get { return "Trends"; }
        }

        /// <summary>
        /// Call to reload contents if required
        /// </summary>
        public override void Reload()
        {
            mEditor.SetContents( mApplication.ApplicationTrends, mApplication.Display );
        }
    }
}
