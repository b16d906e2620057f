/*
 * One editable grid row that pairs a client object with a server device, a server object, a
 * transfer direction and a priority. A row starts either from a bare client object, with the
 * server object cell disabled until a controller is chosen, or from an existing binding whose
 * values fill the cells. Assigning a binding, a controller or a server object refreshes the button
 * cells. Binding assignments and non-null object assignments rerun the Validator type, unit and
 * state-count checks, turning the row red or black and storing the result in _isValid and any
 * binding's IsValid.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.Engine.P2P;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin {
    internal class ObjectBindingRow : DataGridViewRow {

        #region Private members

        private IP2PObjectInfo _clientObject;
        private IP2PObjectInfo _serverObject;
        private IP2PControllerInfo _serverController;
        private IP2PBinding _binding;
        private DGVButtonCell _deviceCell;
        private DGVButtonCell _serverObjCell;
        private DataGridViewComboBoxCell _modeCell;
        private DataGridViewTextBoxCell _prioCell;

        /// <summary>
        /// Starts true, so a row built from a bare client object counts as valid until a check
        /// fails.
        /// </summary>
        private bool _isValid = true;

        #endregion

        #region Constructor

        /// <summary>
        /// There is no server controller yet, so the server object cell stays read-only and gray
        /// until ServerController is set.
        /// </summary>
        public ObjectBindingRow(IP2PObjectInfo clientObject) {
            _clientObject = clientObject;
            _Init();
            DisableCell(_serverObjCell);
        }

        /// <summary>
        /// Fields are assigned before _Init so the cell builders show the binding's device, object,
        /// direction and priority. The binding must have a server object with a parent controller.
        /// A stored IsValid of false is kept as is; true is rechecked, which can still turn it
        /// false.
        /// </summary>
        public ObjectBindingRow(IP2PBinding binding) {

            _binding = binding;
            _clientObject = binding.ClientObject;
            _serverObject = binding.ServerObject;
            _serverController = binding.ServerObject.ParentController;
            _Init();
            _isValid = binding.IsValid;
            if (_isValid) {
                CheckValidity(binding);
            }

        }

        #endregion

        #region Properties

        public IP2PObjectInfo ClientObject {
            get { return _clientObject; }
        }

        public IP2PBinding Binding {
            get { return _binding;  }
            // The value must not be null, because CheckValidity reads its objects. The binding
            // then takes precedence over any chosen controller or server object in both button
            // cells.
            set {
                _binding = value;
                CheckValidity(_binding);
                EnableCell(_serverObjCell);
                _UpdateServerDevice();
                _UpdateServerObject();
            }
        }

        public IP2PControllerInfo ServerController {
            get { return _serverController; }
            // The binding is dropped first so _UpdateServerDevice shows this controller. The
            // previous server object is cleared because it was picked for another device. Row
            // colors are left unchanged.
            set {
                _serverController = value;
                _binding = null;
                EnableCell(_serverObjCell);
                ClearServerObjectCell();
                _UpdateServerDevice();
            }
        }

        /// <summary>
        /// Sets the server object. The cell is updated, anda a validity check is performed.
        /// </summary>
        public IP2PObjectInfo ServerObject {
            set {
                _serverObject = value;
                // When a binding is present, the check uses the binding's objects rather than the
                // assigned one, and the cell keeps showing the binding's server object. With
                // neither a binding nor a value, no check runs.
                if (_binding != null) {
                    CheckValidity(_binding);
                } else if (_serverObject != null) {
                    _CheckObjects(_clientObject, _serverObject);
                }
                _UpdateServerObject();
            }
            get {
                return _serverObject;
            }
        }

        public eP2PDirection Direction {
            get {
                // The mode cell holds the strings added in _BuildModeCell, so a value of "Pull"
                // parses back to eP2PDirection.Pull.
                return (eP2PDirection)Enum.Parse(typeof(eP2PDirection), _modeCell.Value.ToString());
            }
        }

        public bool IsValid {
            get {
                return _isValid;
            }
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Performs a validty check of all, the cells which should be identical between the client and server. It marks the line in red if one of the validity checks fails.
        /// </summary>
        /// <param name="binding"></param>
        public void CheckValidity(IP2PBinding binding) {
            eP2PDirection dir = (eP2PDirection)Enum.Parse(typeof(eP2PDirection), _modeCell.Value.ToString());
            // On failure, _isValid and the stored binding's IsValid become false and the row turns
            // red.
            _CheckObjects(binding.ClientObject, binding.ServerObject);
        }

        /// <summary>
        /// Clear the value in the server property column, and set the value to null
        /// </summary>
        public void ClearServerObjectCell() {
            // Only the server object is reset; the binding and the device cell keep their values.
            _serverObjCell.Value = String.Empty;
            _serverObject = null;
        }

        #endregion

        #region Private methods

        private void _Init() {
            // Cells are added in this order, which fixes their indexes: client object, server
            // device, server object, mode, priority.
            _BuildClientObjectCell();
            _BuildServerDeviceCell();
            _BuildServerObjectCell();
            _BuildModeCell();
            _BuildPriorityCell();
            // Only the binding constructor sets _binding before this point, so a binding already
            // flagged invalid is painted red as soon as its cells exist.
            if (_binding != null && !_binding.IsValid) {
                _Invalidate();
            }
        }

        protected void _BuildClientObjectCell() {
            DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
            // An unnamed object with instance 5 shows as "(5)" and a named one as "Name (5)".
            if (_clientObject.Name == String.Empty) {
                cell.Value = "(" + _clientObject.Instance.ToString() + ")";
            } else {
                cell.Value = _clientObject.Name + " (" + _clientObject.Instance.ToString() + ")";
            }
            Cells.Add(cell);
            cell.ReadOnly = true;
        }

        protected void _BuildServerDeviceCell() {
            BACnetResourcesManager rm = BACnetResourcesManager.Instance();
            _deviceCell = new DGVButtonCell();
            _deviceCell.ToolTipText = rm.GetTextFromKey(eLocalization.KEY_GRID_ADD_SERVER_DEVICE);
            Cells.Add(_deviceCell);
            _UpdateServerDevice();
        }

        protected void _BuildServerObjectCell() {
            BACnetResourcesManager rm = BACnetResourcesManager.Instance();
            _serverObjCell = new DGVButtonCell();
            _serverObjCell.ToolTipText = rm.GetTextFromKey(eLocalization.KEY_GRID_ADD_SERVER_OBJECT);
            Cells.Add(_serverObjCell);
            _UpdateServerObject();
        }

        protected virtual void _BuildModeCell() {
            BACnetResourcesManager rm = BACnetResourcesManager.Instance();
            _modeCell = new DataGridViewComboBoxCell();
            _modeCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
            string[] dirList = new string[] {
                eP2PDirection.Push.ToString(),
                eP2PDirection.Pull.ToString()
                };
            _modeCell.Items.AddRange(dirList);
            // A binding's direction must match one of the item strings; new rows default to the
            // first item, Push.
            if (_binding != null) {
                _modeCell.Value = _binding.P2PDirection.ToString();
            } else {
                _modeCell.Value = _modeCell.Items[0];
            }
            
            _modeCell.ToolTipText = rm.GetTextFromKey(eLocalization.KEY_DOUBLE_CLICK_TO_EDIT);
            Cells.Add(_modeCell);
        }

        protected virtual void _BuildPriorityCell() {
            BACnetResourcesManager rm = BACnetResourcesManager.Instance();
            _prioCell = new DataGridViewTextBoxCell();
            if (_binding != null) {
                _prioCell.Value = _binding.Priority.ToString();
            } else {
                // New rows default to priority 16, stored as an int; a binding's priority is
                // stored as its string.
                _prioCell.Value = 16;
            }
            _prioCell.ToolTipText = rm.GetTextFromKey(eLocalization.KEY_DOUBLE_CLICK_TO_EDIT);
            Cells.Add(_prioCell);
        }

        protected void EnableCell(DataGridViewCell cell) {
            cell.ReadOnly = false;
            cell.Style.ForeColor = Color.Black;
        }

        protected void DisableCell(DataGridViewCell cell) {
            cell.ReadOnly = true;
            // Gray text marks a read-only cell; EnableCell restores black.
            cell.Style.ForeColor = Color.Gray;
        }

        private void _UpdateServerDevice() {
            // Precedence is binding, then chosen controller, then empty. An unnamed controller
            // shows its MAC address instead of a name.
            if (_binding != null) {
                if (String.IsNullOrEmpty(_binding.ServerObject.ParentController.Name)) {
                    _deviceCell.Value = _binding.ServerObject.ParentController.MacAddress.ToString();
                } else {
                    _deviceCell.Value = _binding.ServerObject.ParentController.Name;
                }
            } else if (_serverController != null) {
                if (String.IsNullOrEmpty(_serverController.Name)) {
                    _deviceCell.Value = _serverController.MacAddress.ToString();
                } else {
                    _deviceCell.Value = _serverController.Name;
                }
            } else {
                _deviceCell.Value = String.Empty;
            }
        }

        private void _UpdateServerObject() {
            if (_binding != null) {
                // A null or empty name shows only the instance, "12"; otherwise the cell shows
                // "Name (12)". The client cell, by contrast, adds parentheses in both cases.
                if (_binding.ServerObject.Name == String.Empty || _binding.ServerObject.Name == null) {
                    _serverObjCell.Value = _binding.ServerObject.Instance.ToString();
                } else {
                    _serverObjCell.Value = _binding.ServerObject.Name + " (" + _binding.ServerObject.Instance.ToString() + ")";
                }
            } else if (_serverObject != null) {
                if (_serverObject.Name == String.Empty || _serverObject.Name == null) {
                    _serverObjCell.Value = _serverObject.Instance.ToString();
                } else {
                    _serverObjCell.Value = _serverObject.Name + " (" + _serverObject.Instance.ToString() + ")";
                }
            } else {
                _serverObjCell.Value = String.Empty;
            }
        }

        private void _CheckObjects(IP2PObjectInfo client, IP2PObjectInfo server) {
            bool isValid = true;
            // &= evaluates every check even after one fails. For example, two analog objects whose
            // unit properties differ pass CheckTypes but fail CheckUnits, so the row is
            // invalidated.
            isValid &= Validator.CheckTypes(client, server);
            isValid &= Validator.CheckUnits(client, server);
            isValid &= Validator.CheckNumberOfStates(client, server);
            if (isValid) {
                _Validate();
            } else {
                _Invalidate();
            }
        }

        private void _Invalidate() {
            // The result is written back to the stored binding so it outlives the row. Each cell's
            // own style is also set, because it overrides the row default.
            _isValid = false;
            if (_binding != null) {
                _binding.IsValid = false;
            }
            DefaultCellStyle.ForeColor = Color.Red;
            DefaultCellStyle.SelectionForeColor = Color.Red;
            foreach (DataGridViewCell cell in Cells) {
                cell.Style.ForeColor = Color.Red;
            }
        }

        private void _Validate() {
            _isValid = true;
            if (_binding != null) {
                _binding.IsValid = true;
            }
            DefaultCellStyle.ForeColor = Color.Black;
            // Restores black text and white selected text, undoing _Invalidate.
            DefaultCellStyle.SelectionForeColor = Color.White;
            foreach (DataGridViewCell cell in Cells) {
                cell.Style.ForeColor = Color.Black;
            }
        }

        #endregion
    }
}
