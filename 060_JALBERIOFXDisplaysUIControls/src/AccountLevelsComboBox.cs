using JALBERIO.Common.Collections;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Displays.Accounts;
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Clase para gestionar los niveles de acceso en un ComboBox,
    /// permite seleccionar el nivel y notifica el cambio de nivel.
    /// </summary>
    public class AccountLevelsComboBox : ComboBox
    {
        #region Events

        /// <summary>
        /// Se produce al cambiar el nivel de acceso seleccionado.
        /// </summary>
        public event EventHandler<EventArgs> AccountLevelChanged;

        #endregion

        #region Fields

        /// <summary>
        /// Nivel Seleccionado
        /// </summary>
        private ILevel mSelectedLevel = null;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor de la clase utilizada como objeto visual.
        /// </summary>
        public AccountLevelsComboBox() : base()
        {
            // DropDownList limits the user to listed levels, so SelectedItem is always one of the
            // ILevel objects or null.
            base.DropDownStyle = ComboBoxStyle.DropDownList;
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Establece la colección de niveles asociados a este objeto.
        /// </summary>
        /// <param name="accountLevels"></param>
        public void SetLevels(GenericSet<ILevel> accountLevels)
        {
            // Capture the level before clearing, because Items.Clear resets the selection and the
            // choice would otherwise be lost.
            ILevel currentLevel = SelectedAccountLevel;

            this.Items.Clear();

            // NOTA: set the Display Member *BEFORE* inserting items into the list!
            this.DisplayMember = "Name";

            foreach (ILevel level in accountLevels)
            {
                this.Items.Add(level);
            }

            // Re-select the same object; if it is not among the new levels, SelectedIndex stays at
            // -1.
            SelectedAccountLevel = currentLevel;
            // Fall back to the first level when the previous one is gone, so a non-empty list
            // always shows a selection; an empty list leaves none.
            if (this.SelectedIndex == -1 && this.Items.Count > 0)
                this.SelectedIndex = 0;
            mSelectedLevel = (ILevel)this.SelectedItem;
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Realiza acciones al cambiar el elemento seleccionado
        /// </summary>
        /// <param name="e"></param>
        protected override void OnSelectionChangeCommitted(EventArgs e)
        {
            base.OnSelectionChangeCommitted(e);

            // Reference comparison: the event fires only when the user commits a different level
            // object, not on re-picking the current one.
            if (SelectedItem != mSelectedLevel)
            {
                mSelectedLevel = (ILevel)SelectedItem;
                if (AccountLevelChanged != null)
                    AccountLevelChanged(this, EventArgs.Empty);
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Obtiene o establece un nivel seleccionado de la presente colección de niveles.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public ILevel SelectedAccountLevel
        {
            get
            {
                return mSelectedLevel;
            }
            set
            {
                // Setting the property from code raises no AccountLevelChanged, because that event
                // is only raised from a user commit.
                SelectedItem = value;
                mSelectedLevel = value;
            }
        }

        #endregion
    }
}
