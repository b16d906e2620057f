using System;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This class can be used to determine the validity of values inserted by a user into bound textboxes.
    /// If one or more user values are invalid the <see cref="ContentValidator.IsValid"/> is false.
    /// </summary>
    class ContentValidator
    {	
        #region Private members

        /// <summary>
        /// Each bit is one error identifier, so errorId 3 sets bit value 8. The content is valid
        /// only while every bit is clear.
        /// </summary>
        private int mErrorMask  = 0;

        #endregion

        #region Constructor
        /// <summary>
        /// Inizializes a new instance of  the ContentValidator class.
        /// </summary>
        /// <param name="ownerControl">the control owner  of the set of controls.</param>
        public ContentValidator(System.Windows.Forms.Control ownerControl)
        {
            // The validator needs the owner's Validating event, so a null owner cannot be used.
            if (ownerControl == null)
                throw new ArgumentNullException("ownerControl", "Parameter cant'be null.");

            // This subscription is never removed, so the validator stays alive as long as the
            // owner control does.
            ownerControl.Validating += new System.ComponentModel.CancelEventHandler(this.OnControlValidating);
        }
        #endregion

        #region Private methods

        #region Events Procedures
        private void OnControlValidating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Setting Cancel while any error bit is set keeps focus on the owner, so the user
            // cannot leave while a value is invalid.
            e.Cancel = !this.IsValid;
        }
        #endregion
        
        #endregion
        
        #region Public members


        /// <summary>
        /// This method is used to set the current validity state of editable value. We are using
        /// a mask in order to handle enumerable error identifiers.
        /// </summary>
        /// <param name="errorId">The error identifier.</param>
        /// <param name="value">True if the value is valid.</param>
        public void SetValid(int errorId, bool value)
        {
            // A negative id would give a fractional power of two, which truncates to 0 and would
            // set no bit at all.
            if (errorId < 0)
                throw new ArgumentOutOfRangeException("errorId", errorId, "Value cannot be negative.");

            // Math.Pow returns a double that is then cast to int. Ids from 31 upward do not map to
            // a usable bit, so ids should stay within 0 to 30.
            if (!value)
                mErrorMask |= (int)Math.Pow(2 , errorId);
            else
                mErrorMask &= ~(int)Math.Pow(2 , errorId);
        }
	
        /// <summary>
        /// Gets wether the content is valid or not. 
        /// This is used to detect user interface state.
        /// </summary>
        public bool IsValid
        {
            get{return (this.mErrorMask  == 0);}
        }
		
        #endregion

    }
}
