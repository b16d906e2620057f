/*
 * Dialog that creates or edits one functional block, with a key held between 20000 and 25000 and a
 * name. Setting FunctionalBlock loads the block into the controls. On confirm, the name is checked
 * and the list passed to the constructor is searched for a clash. Only then is the key and name
 * written into the block, either the one given or a new one, and the dialog closes with OK.
 * Callers read FunctionalBlock afterwards.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.Network.LON;
using JALBERIO.FX.UI.LON.Control;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.Common.UI;

namespace JALBERIO.FX.UI.LON {
    public partial class FunctionalBlockForm : System.Windows.Forms.Form {

        private const int FB_MINIMUM = 20000;
        private const int FB_MAXIMUM = 25000;
        private ILONFunctionalBlockList _listFunctionalBlocks;

        #region FIELDS

        private LONFunctionalBlock _functionalBlock;
        /// <summary>
        /// Retrieves or sets the functionalBlock.
        /// </summary>
        /// <value>
        /// The functionalBlock.
        /// </value>
        public LONFunctionalBlock FunctionalBlock {
            get {
                return _functionalBlock;
            }
            set {
                _functionalBlock = value;
                // Setting NumericUpDown.Value outside Minimum..Maximum throws, so the key is
                // clamped first. For example, a key of 30000 shows as 25000 and 100 shows as
                // 20000. The setter expects a non-null block because it reads Key and Name at
                // once.
                if (_functionalBlock.Key < FB_MINIMUM) {
                    txtKey.Value = FB_MINIMUM;
                } else if (_functionalBlock.Key > FB_MAXIMUM) {
                    txtKey.Value = FB_MAXIMUM;
                } else {
                    txtKey.Value = _functionalBlock.Key;
                }
                txtName.Text = _functionalBlock.Name;
            }
        }

        /// <summary>
        /// Never reassigned, so Cancel always closes with DialogResult.Cancel.
        /// </summary>
        private DialogResult _result = DialogResult.Cancel;

        #endregion

        #region CONSTRUCTORS

        ///<summary>
        ///Class constructor
        ///</summary>
        public FunctionalBlockForm(ILONFunctionalBlockList listFunctionalBlocks) {
            this._listFunctionalBlocks = listFunctionalBlocks;
            InitializeComponent();
            if (!this.DesignMode) {
                this.txtName.KeyPress += new KeyPressEventHandler(TextEditFilter.OnKeyPress);
                this.txtName.TextChanged += new EventHandler(TextEditFilter.OnTextChange);
            }
            // The 20000..25000 range is applied after InitializeComponent, which sets the initial
            // Value to FB_MINIMUM.
            this.txtKey.Maximum = FB_MAXIMUM;
            this.txtKey.Minimum = FB_MINIMUM;
        }

        #endregion

        #region EVENT HANDLERS

        private void btnConfirm_Click(object sender, EventArgs e) {
            if (String.IsNullOrEmpty(txtName.Text)) {
                MessageBox.Show("Functional block name cannot be empty!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            } else {
                if (!pFindDuplicatedFuntionalBlock()) {
                    if (_functionalBlock == null) {
                        // With no block supplied, a new one is created. Otherwise the supplied
                        // object itself is edited in place. It is changed only after both checks
                        // pass.
                        _functionalBlock = new LONFunctionalBlock();
                    }                    
                    _functionalBlock.Key = Convert.ToInt64(txtKey.Value);
                    _functionalBlock.Name = txtName.Text;
                    this.DialogResult = DialogResult.OK;
                    this.Close();
                } else {
                    MessageBox.Show("Unable to add the functional block, Key value or Name are present!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        private void btnCancel_Click(object sender, EventArgs e) {
            this.DialogResult = _result;
            this.Close();
        }

        /// <summary>
        /// Returns true when another block already uses the same key or the same name, with names
        /// compared through ToUpper. When editing, the edited block is skipped through Equals, so
        /// it can keep its own key and name. For example, while editing 20001 "Pump" with 20002
        /// "Fan" in the list, typing "fan" or 20002 is a duplicate, but leaving 20001 is not.
        /// </summary>
        private bool pFindDuplicatedFuntionalBlock() {
            for (int i = 0; i < _listFunctionalBlocks.Count; i++) {
                if (this.FunctionalBlock == null) {
                    if (txtKey.Value == _listFunctionalBlocks[i].Key) {
                        return true;
                    }
                    if (txtName.Text.ToUpper() == _listFunctionalBlocks[i].Name.ToUpper()) {
                        return true;
                    }
                } else {
                    if (!this._functionalBlock.Equals(_listFunctionalBlocks[i])) {
                        if (txtKey.Value == _listFunctionalBlocks[i].Key) {
                            return true;
                        }
                        if (txtName.Text.ToUpper() == _listFunctionalBlocks[i].Name.ToUpper()) {
                            return true;
                        }
                    }
                }
            }
            return false;
        }
        #endregion
    }
}
