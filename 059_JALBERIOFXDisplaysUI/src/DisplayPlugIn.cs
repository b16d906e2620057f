using System;
using JALBERIO.Common.Displays;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// This class is the facade to load the application.
    /// Add a reference to this library to load it through this class
    /// </summary>
    public class DisplayPlugIn : IDisposable
    {
        IDisplayApplication mDisplayApplication;
        MainForm mMainForm;

        /// <summary>
        /// All that is needed to load and use a display plugin.
        /// </summary>
        /// <param name="application">IDisplayApplication object</param>
        public DisplayPlugIn( IDisplayApplication application )
        {
            //Setting STA for clipboard operations performance (a thread already STA, as the COM host's, stays as it is)
            if( System.Threading.Thread.CurrentThread.GetApartmentState() != System.Threading.ApartmentState.STA )
                System.Threading.Thread.CurrentThread.SetApartmentState( System.Threading.ApartmentState.STA );

            // The apartment state is set before this check, so it changes even when the argument
            // is null.
            if( application == null ) throw new ArgumentNullException( "application", "Parameter cannot be null." );
            this.mDisplayApplication = application;
        }

        private string LoadAppStream( string xmlFile )
        {
            string  fileName = System.IO.Path.Combine( xmlFile, "Master.apx" );
            using ( System.IO.StreamReader reader = new System.IO.StreamReader( fileName ) )
            {
                return reader.ReadToEnd();
            }
        }

        /// <summary>        
        /// Gets a reference to the display application loaded.
        /// </summary>
        /// <returns>IDisplayApplication interface reference</returns>
        public IDisplayApplication GetApplication()
        {
            return mDisplayApplication;
        }

        /// <summary>
        /// Shows a modal dialog for application coonfiguration
        /// </summary>
        /// <returns>DialogResult class</returns>
        public DialogResult ShowDialog()
        {
            try
            {
                this.mMainForm = new MainForm( this.mDisplayApplication );

                //Get changes through view
                DialogResult dr = this.mMainForm.ShowDialog();
                //Provide this way to return the result because if the plugin returns the application
                //reference, canceled modifications are returned too.
                this.mDisplayApplication = this.mMainForm.Presenter.UpdatedApplication;

                return dr;
            }
            catch ( Exception ex )
            {
                JALBERIO.UI.Controls.ExceptionDialog ed = new JALBERIO.UI.Controls.ExceptionDialog();
                ed.Exception = ex;
                ed.ShowDialog();
                // Any exception while building or showing the form is shown in a dialog and
                // reported as Abort instead of being rethrown.
                return DialogResult.Abort;
            }
        }

        /// <summary>
        /// Gets a value indicating whether changes has been applied or not.
        /// </summary>
        public bool ApplyPressed
        {
            // Valid only after ShowDialog has created the main form; before that mMainForm is
            // null.
            get { return this.mMainForm.ApplyPressed; }
        }

        /// <summary>
        /// Release unmanaged resources
        /// </summary>
        public void Dispose()
        {
            // Dispose may be called whether or not ShowDialog was ever run.
            if ( this.mMainForm != null )
            {
                this.mMainForm.Dispose();
            }
        }
    }
}
