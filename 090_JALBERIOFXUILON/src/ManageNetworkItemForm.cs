/*
 * Runs a modal dialog that creates a new LON network item (input or output network variable,
 * configuration property, or change-of-value tuning CP) for a LONProfile, or shows an existing one
 * with only its value editable. The constructor fills the storage-class, type and functional-block
 * combos. The caller may then assign NetworkItem, which switches the form to view/edit mode and
 * locks the identity fields. Changes to storage class or type re-run pUpdateIndex and pUpdateValue
 * to reset the index range and the value controls. On OK, pCanCloseForm validates the input. In
 * add mode it builds the item, checks it by briefly inserting it into the profile, and leaves it
 * in _networkItem for the caller to read after DialogResult.OK.
 */
using System;
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Network.LON;
using JALBERIO.FX.Types;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.UI.LON.Exception;

namespace JALBERIO.FX.UI.LON
{
    public partial class ManageNetworkItemForm : Form
    {
        /// <summary>
        /// These strings are both the visible combo entries and the switch keys used in every
        /// handler, so any edit must keep all the switches consistent. The last three are added to
        /// cbStorageClass only by pPopulateFormControls.
        /// </summary>
        private const string STORAGE_CLASS_NVI                      = "Free NVI Item";
        private const string STORAGE_CLASS_NVO                      = "Free NVO Item";
        private const string STORAGE_CLASS_CP                       = "Free CP Item";
        private const string STORAGE_CLASS_CHANGE_OF_VALUE          = "Change of value";
        private const string STORAGE_CLASS_MIN_SEND_TIME            = "Min Send time";
        private const string STORAGE_CLASS_SEND_HEART_BEAT          = "Send Heart beat";
        private const string STORAGE_CLASS_RECEIVE_HEART_BEAT       = "Receive Heart beat";
        /// <summary>
        /// Used only by casting cbStorageClass.SelectedIndex in pUpdateIndex, so the numeric values
        /// must stay 0 to 4 in the order that the constructor adds items.
        /// </summary>
        public enum eStorageClass
        {
            NetworkVariableInput    = 0,
            NetworkVariableOutput   = 1,
            ConfigurationProperty   = 2,
            ChangeOfValue           = 3,
            SystemVariable          = 4
        }

        /// <summary>
        /// Null in add mode until pCanCloseForm builds a valid item. Otherwise it holds the item
        /// being shown.
        /// </summary>
        private LONNetworkItem  _networkItem;

        /// <summary>
        /// The setter needs a non-null item and the combos the constructor fills, because
        /// pPopulateFormControls selects entries in them and disables the identity fields.
        /// </summary>
        public LONNetworkItem NetworkItem
        {
            get { return _networkItem; }
            set
            {
                _networkItem = value;
                pPopulateFormControls();
            }
        }

        /// <summary>
        /// Read for device capacities, functional blocks and existing items. pCanCloseForm adds and
        /// then removes entries in its CPItems and NVItems lists.
        /// </summary>
        private LONProfile      _profile;
        private TypeBuilderEx   _typeBuilder;
        /// <summary>
        /// When SI, values pass through unchanged. Any other system is converted through Utility
        /// and the type's UnitsOfMeasures.
        /// </summary>
        private MeasureSystem   _measureSystem;
        private System.Windows.Forms.Label lbMeasureValue;
        private System.Windows.Forms.Label lbAnyChange;
        private System.Windows.Forms.NumericUpDown txtValue;
        private System.Windows.Forms.Label lbValue;
        private System.Windows.Forms.ComboBox cbStorageClass;
        private System.Windows.Forms.ComboBox cbSNVTType;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Button btnConfirm;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lbIndex;
        private System.Windows.Forms.NumericUpDown txtIndex;
        private System.Windows.Forms.Label lbType;
        private System.Windows.Forms.Label lbName;
        private System.Windows.Forms.Label lbClass;
        private System.Windows.Forms.Label lbNotRequired;
        private System.Windows.Forms.ComboBox cbFuncBlock;
        private Label label1;

        /// <summary>
        /// InitializeComponent must run first because every later line touches controls.
        /// pPopulateComboFuncBlock must run before the first storage-class selection, because the
        /// CP branch of that handler sets cbFuncBlock.SelectedIndex.
        /// </summary>
        public ManageNetworkItemForm(TypeBuilderEx typeBuilder, MeasureSystem measureSystem, LONProfile profile)
        {
            _typeBuilder    = typeBuilder;
            _measureSystem  = measureSystem;
            _profile        = profile;

            InitializeComponent();

            // Both labels share the spot of txtValue. pUpdateValue makes at most one of txtValue,
            // lbAnyChange and lbNotRequired visible, so the overlap never shows.
            lbAnyChange.Location    = new System.Drawing.Point(101, 103);
            lbNotRequired.Location  = new System.Drawing.Point(101, 103);
            pPopulateComboFuncBlock();
	
            cbStorageClass.Items.Add(STORAGE_CLASS_NVI);
            cbStorageClass.Items.Add(STORAGE_CLASS_NVO);
            cbStorageClass.Items.Add(STORAGE_CLASS_CP);
            // The change-of-value class is offered only when the device supports COV CPs. Without
            // it, a later appended system class lands at index 3.
            if (_profile.DeviceCapabilities.MaxCOVCPs > 0) cbStorageClass.Items.Add(STORAGE_CLASS_CHANGE_OF_VALUE);

            // This raises cbStorageClass_OnSelectedIndexChanged while cbSNVTType is still empty.
            // That is harmless because the NVI branch of pUpdateValue never reads the selected
            // type.
            cbStorageClass.SelectedItem = STORAGE_CLASS_NVI;

            // Each id from 1 to 254 is passed to the builder as a decimal string. The ids listed
            // in the switch are skipped, and any id whose Build throws is dropped by the empty
            // catch. The combo therefore holds only types that built without error.
            for (int i = 1; i < 255; i++)
            {
                try
                {
                    switch (i)
                    {
                        case 73:
                        case 74:
                        case 90:
                        case 92:
                        case 93:
                        case 114:
                            break;
                        default:
                            JALBERIO.Common.Types.Type newSNVType = _typeBuilder.Build(Convert.ToString(i));
                            cbSNVTType.Items.Add(newSNVType);
                            break;
                    }
                }
                catch { }
            }

            // Selecting index 0 raises cbSNVTType_OnSelectedIndexChanged. The explicit calls below
            // still refresh the controls when no type could be built.
            if (cbSNVTType.Items.Count > 0)
                cbSNVTType.SelectedIndex = 0;

            pUpdateIndex();
            pUpdateValue();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// In add mode pCanCloseForm assigns _networkItem, so it is non-null by the time the name
        /// is written. In view mode it only checks the name.
        /// </summary>
        private void btnConfirm_Click(object sender, EventArgs e)
        {
            if (!pCanCloseForm())
                return;

            _networkItem.Name = txtName.Text;
            // The value is written only when the value box is shown and the type is numeric. For
            // non-SI systems the displayed number is converted back to the internal value first.
            if (txtValue.Visible && _networkItem.Type is NumericType)
            {
                NumericType type = (NumericType)_networkItem.Type;
                if (_measureSystem == MeasureSystem.SI)
                    _networkItem.Value = type.CreateValue(Convert.ToDouble(txtValue.Value));
                else
                    _networkItem.Value = type.CreateValue(Utility.ConvertFromMeasureSystemToInternalValue((eMeasureSystem)_measureSystem, type, Convert.ToDouble(txtValue.Value)));
            }
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// The index maximum is capacity minus one, and the proposed index is the highest used
        /// index plus one, clamped to that maximum. For example, MaxNVCount 62 gives a maximum of
        /// 61; if 61 is already used, the proposal of 62 becomes 61. The three system classes match
        /// no case here, so both values stay 0.
        /// </summary>
        private void cbStorageClass_OnSelectedIndexChanged(object sender, EventArgs e)
        {
            string                  sStorageClass;
            int                     nNextIndex = 0;
            int                     nMaxIndex = 0;

            sStorageClass = (string)cbStorageClass.SelectedItem;
            switch (sStorageClass)
            {
                case STORAGE_CLASS_NVI:
                case STORAGE_CLASS_NVO:
                    cbFuncBlock.Enabled = true;
                    nMaxIndex = _profile.DeviceCapabilities.MaxNVCount - 1;
                    nNextIndex = JALBERIO.FX.Profiles.LON.Utility.GetLonIndexMaxValueNVs(_profile) + 1;
                    break;
                case STORAGE_CLASS_CP:
                case STORAGE_CLASS_CHANGE_OF_VALUE:
                    // CP and COV items always go to the first listed functional block, so the
                    // selector is reset and disabled.
                    cbFuncBlock.SelectedIndex = 0;
                    cbFuncBlock.Enabled = false;
                    nMaxIndex = _profile.DeviceCapabilities.MaxCPCount - 1;
                    nNextIndex = JALBERIO.FX.Profiles.LON.Utility.GetLonIndexMaxValueCPs(_profile) + 1;
                    break;
            }
            txtIndex.Maximum    = nMaxIndex;
            txtIndex.Value      = nNextIndex > nMaxIndex ? nMaxIndex : nNextIndex;

            switch (sStorageClass)
            {
                case STORAGE_CLASS_NVI:
                case STORAGE_CLASS_NVO:
                case STORAGE_CLASS_CP:
                case STORAGE_CLASS_CHANGE_OF_VALUE:
                    cbSNVTType.Enabled = true;
                    break;
                case STORAGE_CLASS_MIN_SEND_TIME:
                case STORAGE_CLASS_SEND_HEART_BEAT:
                case STORAGE_CLASS_RECEIVE_HEART_BEAT:
                    {
                        // The system classes have a fixed type, so the combo is disabled and its
                        // text set directly instead of picking an item.
                        cbSNVTType.Enabled = false;
                        cbSNVTType.Text = "107 - time_sec";
                        break;
                    }
            }

            pUpdateIndex();
            pUpdateValue();
        }

        private void cbSNVTType_OnSelectedIndexChanged(object sender, EventArgs e)
        {
            pUpdateIndex();
            pUpdateValue();
        }

        /// <summary>
        /// The allowed range is 0 up to the smaller of capacity minus one and the highest used
        /// index plus one. The previous value is kept only if it still fits; otherwise 0 remains.
        /// For example, MaxCPCount 10 gives 9, and a highest CP index of 4 caps it at 5, so a
        /// previous 7 becomes 0. Value is set to 0 before Maximum changes so that lowering the
        /// limit never meets an out-of-range value.
        /// </summary>
        private void pUpdateIndex()
        {
            decimal currentIndex;

            currentIndex = txtIndex.Value;
            txtIndex.Increment  = 1;
            txtIndex.Minimum    = 0;
            txtIndex.Value      = 0;
            // The cast relies on the combo items being added in the same order as the
            // eStorageClass values. The class of a system CP that is shown is added after them,
            // so it reads as SystemVariable, or as ChangeOfValue where the device has no COV
            // CPs. Any other selection throws StorageClassNotSupported.
            switch ((eStorageClass)cbStorageClass.SelectedIndex)
            {
                case eStorageClass.NetworkVariableInput:
                case eStorageClass.NetworkVariableOutput:
                    txtIndex.Maximum = _profile.DeviceCapabilities.MaxNVCount - 1;
                    if (txtIndex.Maximum > Utility.GetLonIndexMaxValueNVs(_profile) + 1)
                        txtIndex.Maximum = Utility.GetLonIndexMaxValueNVs(_profile) + 1;
                    if (currentIndex <= txtIndex.Maximum)
                        txtIndex.Value = currentIndex;
                    break;
                case eStorageClass.ConfigurationProperty:
                case eStorageClass.ChangeOfValue:
                case eStorageClass.SystemVariable:
                    txtIndex.Maximum = _profile.DeviceCapabilities.MaxCPCount - 1;
                    if (txtIndex.Maximum > Utility.GetLonIndexMaxValueCPs(_profile) + 1)
                        txtIndex.Maximum = Utility.GetLonIndexMaxValueCPs(_profile) + 1;
                    if (currentIndex <= txtIndex.Maximum)
                        txtIndex.Value   = currentIndex;
                    break;
                default:
                    throw new LONUIException(LONUIException.eLONUIExceptionExceptionType.StorageClassNotSupported);
            }
        }

        /// <summary>
        /// All four value-area controls are hidden first, then one group is shown. Plain NV and CP
        /// items show "Not required". COV and the system classes show the value box with units and
        /// limits for numeric types, and "At any change" otherwise.
        /// </summary>
        private void pUpdateValue()
        {
            JALBERIO.Common.Types.Type selectedType;

            // Null while the type combo is empty. The is-checks below treat null as non-numeric.
            selectedType = (JALBERIO.Common.Types.Type)cbSNVTType.SelectedItem;
            
            string                  sStorageClass;

            sStorageClass = (string)cbStorageClass.SelectedItem;

            txtValue.Visible        = false;
            lbMeasureValue.Visible  = false;
            lbAnyChange.Visible     = false;
            lbNotRequired.Visible   = false;

            switch (sStorageClass)
            {
                case STORAGE_CLASS_NVI:
                case STORAGE_CLASS_NVO:
                case STORAGE_CLASS_CP:
                    lbNotRequired.Visible = true;
                    break;
                case STORAGE_CLASS_CHANGE_OF_VALUE:
                case STORAGE_CLASS_MIN_SEND_TIME:
                case STORAGE_CLASS_SEND_HEART_BEAT:
                case STORAGE_CLASS_RECEIVE_HEART_BEAT:
                    if (selectedType is NumericType)
                    {
                        txtValue.Visible = true;
                        lbMeasureValue.Visible = true;
                        pSetLimit((NumericType)selectedType);
                    }
                    else
                        lbAnyChange.Visible = true;
                    break;
                default:
                    lbAnyChange.Visible = true;
                    break;
            }
        }

        /// <summary>
        /// System variables are recognised by Equals against the profile's getters. Their class
        /// string is appended to the combo, and Items.Add returns the new index, which is then
        /// selected. Other permanent items map to the COV or CP class, and non-permanent ones to
        /// NVI or NVO by Direction.
        /// </summary>
        private void pPopulateFormControls()
        {
            if (_networkItem.IsPermanent)
            {
                if (_networkItem.Equals(_profile.GetMinSendTimeVariable()))
                    cbStorageClass.SelectedIndex = cbStorageClass.Items.Add(STORAGE_CLASS_MIN_SEND_TIME);
                else if (_networkItem.Equals(_profile.GetReceiveHeartBeatVariable()))
                    cbStorageClass.SelectedIndex = cbStorageClass.Items.Add(STORAGE_CLASS_RECEIVE_HEART_BEAT);
                else if (_networkItem.Equals(_profile.GetSendHeartBeatVariable()))
                    cbStorageClass.SelectedIndex = cbStorageClass.Items.Add(STORAGE_CLASS_SEND_HEART_BEAT);
                else if (_networkItem is LONNetworkTuningCP)
                    cbStorageClass.SelectedItem = STORAGE_CLASS_CHANGE_OF_VALUE;
                else
                    cbStorageClass.SelectedItem = STORAGE_CLASS_CP;
            }
            else
                cbStorageClass.SelectedItem = _networkItem.Direction == eDirection.Input ? STORAGE_CLASS_NVI : STORAGE_CLASS_NVO;

            // pSetLimit runs before the value is assigned, so the NumericUpDown range already
            // covers the item's value in the display unit.
            if (_networkItem is LONNetworkTuningCP && _networkItem.Type is NumericType)
            {
                lbMeasureValue.Text = ((NumericType)_networkItem.Type).UnitsOfMeasures[(eMeasureSystem)_measureSystem].Unit.Label;
                pSetLimit((NumericType)_networkItem.Type);

                if (_measureSystem == MeasureSystem.SI)
                    txtValue.Value = Convert.ToDecimal(((NumericValue)_networkItem.Value).ToNumeric());
                else
                    txtValue.Value = Convert.ToDecimal(Utility.ConvertFromInternalValueToMeasureSystem((eMeasureSystem)_measureSystem, (NumericType)_networkItem.Type, (NumericValue)_networkItem.Value));
            }

            // Every identity field is locked, so in view mode only txtValue can change what
            // btnConfirm_Click writes back.
            cbStorageClass.Enabled  = false;
            cbSNVTType.Enabled      = false;
            txtIndex.Enabled        = false;
            txtName.Enabled         = false;
            cbFuncBlock.Enabled     = false;

            txtName.Text            = _networkItem.Name;
            txtIndex.Value          = _networkItem.LONIndex;
            // This raises cbSNVTType_OnSelectedIndexChanged, which re-runs pUpdateIndex and
            // pUpdateValue for the item's type.
            cbSNVTType.SelectedItem = _networkItem.Type;
        }

        private long pGetFunctionalBlockKey(ILONNetworkItem oLONNetworkItem)
        {
            // An item without a functional block gets long.MaxValue. It matches the selected
            // block only if that block's key is also long.MaxValue.
            long nLONFunctionalBlockKey = long.MaxValue;
            if (oLONNetworkItem.FunctionalBlock != null)
                nLONFunctionalBlockKey = oLONNetworkItem.FunctionalBlock.Key;
            return nLONFunctionalBlockKey;
        }

        /// <summary>
        /// True only when both items are in the same functional block and the names match after
        /// trimming and upper-casing. For example, "Temp " matches "TEMP" but not "Temp1".
        /// </summary>
        private bool pIsLonNameEqual(long nFunctBlockKey, string strName, LONNetworkItem oLonItem)
        {
            bool bRetVal = false;
            
            if (nFunctBlockKey != pGetFunctionalBlockKey(oLonItem)) return false;
            if (oLonItem.Name.ToUpper().Trim() == strName.ToUpper().Trim())
                bRetVal = true;
            return bRetVal;
        }

        /// <summary>
        /// Needs at least one functional block with a non-zero key, because selecting index 0 on an
        /// empty combo throws.
        /// </summary>
        private void pPopulateComboFuncBlock()
        {
            cbFuncBlock.Items.Clear();
            foreach (LONFunctionalBlock fb in _profile.FunctionalBlocks)
            {
                // skip the system Functional Block
                if (fb.Key == 0)
                    continue;
                
                cbFuncBlock.Items.Add(fb);
            }
            cbFuncBlock.SelectedIndex = 0;
        }

        /// <summary>
        /// CP and COV names are checked against CPItems, and every other class against NVItems.
        /// Items whose OnTheNetwork is false are ignored. In edit mode, entries with the same
        /// LONIndex as the shown item are skipped so that it does not clash with itself. Names are
        /// compared within the selected functional block only.
        /// </summary>
        private bool pIsLonNameDuplicated()
        {
            bool                bRetVal             = false;
            LONFunctionalBlock  lonFunc             = null;
            string              strNameToChek       = txtName.Text.Trim();
            bool                bCheckIsCP          = false;
            string              sStorageClass       = (string)cbStorageClass.SelectedItem;
            LONNetworkItem      cLonNetworkItem;

            switch (sStorageClass)
            {
                case STORAGE_CLASS_NVI:
                case STORAGE_CLASS_NVO:
                    bCheckIsCP = false;
                    break;
                case STORAGE_CLASS_CP:
                case STORAGE_CLASS_CHANGE_OF_VALUE:
                    bCheckIsCP = true;
                    break;
            }
            
            // A null NetworkItem means the form is adding a new item.
            if (NetworkItem == null)
            {
                // add
                if (bCheckIsCP == true)
                {
                    foreach (ILONNetworkCP oItem in _profile.CPItems)
                    {
                        cLonNetworkItem = (LONNetworkItem)oItem;
                        if (cLonNetworkItem.OnTheNetwork == false) continue;
                        lonFunc = (LONFunctionalBlock)cbFuncBlock.SelectedItem; 
                        
                        if (pIsLonNameEqual(lonFunc.Key, strNameToChek, cLonNetworkItem))
                        {
                            bRetVal = true;
                            break;
                        }
                    }
                }
                else
                {
                    foreach (ILONNetworkNV oItem in _profile.NVItems)
                    {
                        cLonNetworkItem = (LONNetworkItem)oItem;
                        if (cLonNetworkItem.OnTheNetwork == false) continue;
                        lonFunc = (LONFunctionalBlock)cbFuncBlock.SelectedItem;
                        
                        if (pIsLonNameEqual(lonFunc.Key, strNameToChek, cLonNetworkItem))
                        {
                            bRetVal = true;
                            break;
                        }
                    }
                }
            }else
            {
                // modify
                if (bCheckIsCP == true)
                {
                    foreach (ILONNetworkCP oItem in _profile.CPItems)
                    {
                        cLonNetworkItem = (LONNetworkItem)oItem;
                        if (cLonNetworkItem.OnTheNetwork == false) continue;
                        if (cLonNetworkItem.LONIndex == NetworkItem.LONIndex) continue;

                        lonFunc = (LONFunctionalBlock)cbFuncBlock.SelectedItem;
                        if (pIsLonNameEqual(lonFunc.Key, strNameToChek, cLonNetworkItem))
                        {
                            bRetVal = true;
                            break;
                        }
                    }

                }else
                {
                    foreach (ILONNetworkNV oItem in _profile.NVItems)
                    {
                        cLonNetworkItem = (LONNetworkItem)oItem;
                        if (cLonNetworkItem.OnTheNetwork == false) continue;
                        if (cLonNetworkItem.LONIndex == NetworkItem.LONIndex) continue;
                        
                        lonFunc = (LONFunctionalBlock)cbFuncBlock.SelectedItem;
                        if (pIsLonNameEqual(lonFunc.Key, strNameToChek, cLonNetworkItem))
                        {
                            bRetVal = true ;
                            break ;
                        }
                    }
	            }
            }
            return bRetVal ;
        }

        /// <summary>
        /// Check if a Logical Name with this name is already present in the network.
        /// </summary>
        /// <returns>True if it exists</returns>
        private bool _pExistName_SOS()
        {
            // Unlike pIsLonNameDuplicated, this compares names exactly, case-sensitively and
            // without trimming, across both CP and NV lists and regardless of functional block. In
            // edit mode the shown item is excluded by Equals instead of by index.
            int i = 0;
            for (i = 0; i < _profile.CPItems.Count; i++)
            {
                if (NetworkItem == null)
                {
                    if (((ILONNetworkItem)_profile.CPItems[i]).Name == txtName.Text)
                        return true;
                }
                else
                {
                    if (!NetworkItem.Equals(_profile.CPItems[i]) && (((ILONNetworkItem)_profile.CPItems[i]).Name == txtName.Text))
                        return true;
                }
            }
            for (i = 0; i < _profile.NVItems.Count; i++)
            {
                if (NetworkItem == null)
                {
                    if (((ILONNetworkItem)_profile.NVItems[i]).Name == txtName.Text)
                        return true;
                }
                else
                {
                    if (!NetworkItem.Equals(_profile.NVItems[i]) && (((ILONNetworkItem)_profile.NVItems[i]).Name == txtName.Text))
                        return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Check if this Index is already present in the network.
        /// </summary>
        /// <returns>True if it exists</returns>
        private bool pExistIndex()
        {
	        // The txtIndex value is compared with every LONIndex in the list for the selected
	        // class, without excluding an item being edited.
	        switch ((string)cbStorageClass.SelectedItem)
	        {
                case STORAGE_CLASS_NVI:
                case STORAGE_CLASS_NVO:
                    for (int i = 0; i < _profile.NVItems.Count; i++)
			        {
                        if ((decimal)((LONNetworkItem)_profile.NVItems[i]).LONIndex == txtIndex.Value)
                            return true;
			        }
			        break;
                case STORAGE_CLASS_CP:
                case STORAGE_CLASS_CHANGE_OF_VALUE:
                case STORAGE_CLASS_MIN_SEND_TIME:
                case STORAGE_CLASS_SEND_HEART_BEAT:
                case STORAGE_CLASS_RECEIVE_HEART_BEAT:
                    for (int i = 0; i < _profile.CPItems.Count; i++)
			        {
                        if ((decimal)((LONNetworkItem)_profile.CPItems[i]).LONIndex == txtIndex.Value)
                            return true;
			        }
			        break;
	        }
	        return false;
        }

        /// <summary>
        /// Checks run in order: non-empty name, then no duplicate in the functional block, then, in
        /// add mode only, building and validating the new item. A name of only spaces passes the
        /// first check, and pIsLonNameDuplicated then compares it trimmed.
        /// </summary>
        private bool pCanCloseForm()
        {
            int                             maxLonIndexValueCPs;
            int                             maxLonIndexValueNVs;

            // Show MessageBox if not true
            if (string.IsNullOrEmpty(txtName.Text))
            {
                System.Windows.Forms.MessageBox.Show("LONMark name is mandatory.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }

            // Check if it exists already a network item with the same name
            // in the target functional block
            if (pIsLonNameDuplicated())
            {
                System.Windows.Forms.MessageBox.Show("There is already a LONMark item with the same name in this functional block.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
		        return false;
	        }

        	if (NetworkItem == null)
	        {
		        LONNetworkItem networkItem = null;

                // New items take the next index after the highest used in their list, not the
                // number shown in txtIndex. For example, if the highest NV index is 12, a new NV
                // gets 13.
                maxLonIndexValueCPs = JALBERIO.FX.Profiles.LON.Utility.GetLonIndexMaxValueCPs(_profile) + 1;
                maxLonIndexValueNVs = JALBERIO.FX.Profiles.LON.Utility.GetLonIndexMaxValueNVs(_profile) + 1;


		        // Retrieve the selected SNVT from the combobox
                JALBERIO.Common.Types.Type selectedType = (JALBERIO.Common.Types.Type)cbSNVTType.SelectedItem;

                bool bAddMinSendTime;
                switch ((string)cbStorageClass.SelectedItem)
		        {
                    case STORAGE_CLASS_NVI:
                        networkItem = new LONNetworkNV();
				        networkItem.Direction    = eDirection.Input;
				        networkItem.IsSystemVariable    = false;
				        networkItem.IsPermanent         = false;
                        // The type is rebuilt by _typeBuilder from the selected entry's NumericID
                        // instead of reusing the combo entry itself.
                        networkItem.Type                = _typeBuilder.Build(Convert.ToString(selectedType.NumericID));
                        networkItem.LONIndex            = maxLonIndexValueNVs;
				        networkItem.FunctionalBlock     = (LONFunctionalBlock)cbFuncBlock.SelectedItem;
				        networkItem.OnTheNetwork        = true;
				        break;

                    case STORAGE_CLASS_NVO:
                        networkItem = new LONNetworkNV();
                        networkItem.Direction           = eDirection.Output;
                        networkItem.IsSystemVariable    = false;
                        networkItem.IsPermanent         = false;
                        networkItem.Type                = _typeBuilder.Build(Convert.ToString(selectedType.NumericID));
                        networkItem.LONIndex            = maxLonIndexValueNVs;
                        networkItem.FunctionalBlock     = (LONFunctionalBlock)cbFuncBlock.SelectedItem;
                        networkItem.OnTheNetwork        = true;
				        break;

                    case STORAGE_CLASS_CP:
				        // A plain CP is permanent, so later steps place it in CPItems and give it
				        // self-documentation.
				        networkItem = new LONNetworkCP(eLONApplicability.Config, eLONScopeCP.DeviceAndSubDevice);
                        networkItem.Direction           = eDirection.Input;
                        networkItem.IsSystemVariable    = false;
                        networkItem.IsPermanent         = true;
                        networkItem.Type                = _typeBuilder.Build(Convert.ToString(selectedType.NumericID));
                        networkItem.LONIndex            = maxLonIndexValueCPs;
                        networkItem.FunctionalBlock     = (LONFunctionalBlock)cbFuncBlock.SelectedItem;
                        networkItem.OnTheNetwork        = true;
				        break;

                    case STORAGE_CLASS_CHANGE_OF_VALUE:
				        // A COV item is a tuning CP marked both system variable and permanent,
				        // with ResourceIndex set to a fixed value.
				        networkItem = new LONNetworkTuningCP();
				        networkItem.Direction           = eDirection.Input ;
				        networkItem.IsSystemVariable    = true;
				        networkItem.IsPermanent         = true;
                        networkItem.Type                = _typeBuilder.Build(Convert.ToString(selectedType.NumericID));
                        ((LONNetworkCP)((LONNetworkTuningCP)networkItem)).ResourceIndex = Convert.ToInt32("27");
                        networkItem.LONIndex            = maxLonIndexValueCPs;
				        networkItem.FunctionalBlock     = (LONFunctionalBlock)cbFuncBlock.SelectedItem;
				        networkItem.OnTheNetwork        = true;
				        break;

                    case STORAGE_CLASS_MIN_SEND_TIME:
				        // The system classes are only checked here for an existing instance. Each
				        // may exist once, and Min Send Time also needs COV support.
				        if ((_profile.GetMinSendTimeVariable() != null) || (_profile.DeviceCapabilities.MaxCOVCPs == 0))
				        {
					        System.Windows.Forms.MessageBox.Show("Cannot add another Min Send Time variable", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
					        return false;
				        }
				        break;

                    case STORAGE_CLASS_RECEIVE_HEART_BEAT:
				        if (_profile.GetReceiveHeartBeatVariable() != null)
				        {
					        System.Windows.Forms.MessageBox.Show("Cannot add another Receive Heart Beat variable", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
					        return false;
				        }
				        break;

                    case STORAGE_CLASS_SEND_HEART_BEAT:
				        if (_profile.GetSendHeartBeatVariable() != null)
				        {
					        System.Windows.Forms.MessageBox.Show("Cannot add another Send Heart Beat variable", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
					        return false;
				        }
				        break;
		        }

		        // The item joins the profile before BuildSelfDocumentation runs, because the
		        // builder is given the profile as well as the item.
		        if (networkItem.IsPermanent)
                {
                    LONNetworkFactory oFactory = new LONNetworkFactory(_measureSystem);
                    _profile.CPItems.Add((LONNetworkCP)networkItem);
                    networkItem.SelfDocumentation = oFactory.BuildSelfDocumentation((LONNetworkCP)networkItem,_profile);
                    
                }
                else
                    _profile.NVItems.Add((LONNetworkNV)networkItem);

                bAddMinSendTime = false;
                LONNetworkCP newMinSendTimeCP = null;
                LONNetworkTuningCP minSendTimeItem = null;
                // A COV item may also need a Min Send Time CP. Utility decides and returns its
                // template, which is wrapped in a tuning CP at the next free CP index. For
                // example, if the highest CP index is 4, the COV item gets 5 and the Min Send Time
                // CP gets 6.
                if (Utility.IsCOV(networkItem))
                {
                    if (Utility.MustCreateLonCPMinSendTime(_profile, out newMinSendTimeCP))
                    {
                        minSendTimeItem = new LONNetworkTuningCP(newMinSendTimeCP);
                        minSendTimeItem.LONIndex = JALBERIO.FX.Profiles.LON.Utility.GetLonIndexMaxValueCPs(_profile) + 1;
                        _profile.CPItems.Add(minSendTimeItem);
                        bAddMinSendTime = true;
                    }
                }

                string sError = string.Empty;
                LONProfileValidator validator = null;
                // The new item, and any Min Send Time CP added for it, stay in the profile only
                // while IsValid runs. On failure they are removed here. On success they are
                // removed just below. So this method only ever leaves the profile as it found it,
                // and the item is kept only as NetworkItem for the caller to add.
                if (!_profile.IsValid(ref sError, ref validator))
		        {
                    // The message and the list to undo follow IsPermanent, which matches the list
                    // the item was added to above.
                    if (networkItem.IsPermanent)
			        {
                        System.Windows.Forms.MessageBox.Show("Unable to add Configuration Property due to the following error:\n" + sError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
				        _profile.CPItems.Remove((LONNetworkCP)networkItem);
                        if (bAddMinSendTime)
                        {
                            _profile.CPItems.Remove(minSendTimeItem);
                        }

			        }
			        else
			        {
                        System.Windows.Forms.MessageBox.Show("Unable to add network variable due to the following error:\n" + sError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        _profile.NVItems.Remove((LONNetworkNV)networkItem);
			        }
			        return false;
		        }

                if (networkItem.IsPermanent)
		        {
                    _profile.CPItems.Remove((LONNetworkCP)networkItem);
                    if (bAddMinSendTime)
                    {
                        _profile.CPItems.Remove(minSendTimeItem);
                    }

		        }
		        else
		        {
                    _profile.NVItems.Remove((LONNetworkNV)networkItem);
		        }
                // The field is set directly instead of through NetworkItem, because the property
                // setter would run pPopulateFormControls and lock the form.
                _networkItem = networkItem;
            }

            return true;
        }

        /// <summary>
        /// Sets the unit label, range, step and display precision of txtValue for a numeric type in
        /// the current measure system.
        /// </summary>
        private void pSetLimit(NumericType type)
        {
            lbMeasureValue.Text = type.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Unit.Label;

            try
            {
                txtValue.Minimum    = Convert.ToDecimal(type.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Min);
                txtValue.Maximum    = Convert.ToDecimal(type.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Max);
            }
            catch (System.Exception)
            {
                // If Min or Max cannot be converted to decimal, both limits fall back to -1, so -1
                // is the only value the box accepts.
                txtValue.Minimum    = -1;
                txtValue.Maximum    = -1;
            }

            // The SI step is A_Coef times ten to the power B_Coef. For example, A_Coef 1 and
            // B_Coef -1 give a step of 0.1.
            decimal increment = Convert.ToDecimal((type.A_Coef * Math.Pow(10, type.B_Coef)));
            
            if (_measureSystem == MeasureSystem.SI)
                txtValue.Increment = increment;
            else
            {
                // Converting both the step and zero and taking the difference yields a step size
                // even for units with an offset. If a conversion is k·x + c, the result is k times
                // the step, with c cancelled.
                IPhysicalUnit unit = (IPhysicalUnit)type.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Unit;
                decimal incrementInOtherUnit = (decimal)unit.ConvertFromBaseSIUnit(Convert.ToDouble(increment));
                decimal zeroInOtherUnit = (decimal)unit.ConvertFromBaseSIUnit(0.0);

                txtValue.Increment = incrementInOtherUnit - zeroInOtherUnit;
            }

            // Three decimal places are shown whatever the step, so steps finer than 0.001 are not
            // displayed exactly.
            txtValue.DecimalPlaces = 3;
        }
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // The container is disposed only on an explicit Dispose and only if the designer
            // created one.
            if( disposing && (components != null) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// Stays null unless designer code creates a container. Dispose checks it before use.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lbClass = new System.Windows.Forms.Label();
            this.lbType = new System.Windows.Forms.Label();
            this.lbName = new System.Windows.Forms.Label();
            this.lbMeasureValue = new System.Windows.Forms.Label();
            this.lbAnyChange = new System.Windows.Forms.Label();
            this.txtValue = new System.Windows.Forms.NumericUpDown();
            this.lbValue = new System.Windows.Forms.Label();
            this.cbStorageClass = new System.Windows.Forms.ComboBox();
            this.cbSNVTType = new System.Windows.Forms.ComboBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.btnConfirm = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lbIndex = new System.Windows.Forms.Label();
            this.txtIndex = new System.Windows.Forms.NumericUpDown();
            this.lbNotRequired = new System.Windows.Forms.Label();
            this.cbFuncBlock = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.txtValue)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtIndex)).BeginInit();
            this.SuspendLayout();
            // 
            // lbClass
            // 
            this.lbClass.Location = new System.Drawing.Point(0, 5);
            this.lbClass.Name = "lbClass";
            this.lbClass.Size = new System.Drawing.Size(95, 20);
            this.lbClass.TabIndex = 0;
            this.lbClass.Text = "Storage class ";
            this.lbClass.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lbType
            // 
            this.lbType.Location = new System.Drawing.Point(0, 30);
            this.lbType.Name = "lbType";
            this.lbType.Size = new System.Drawing.Size(95, 20);
            this.lbType.TabIndex = 2;
            this.lbType.Text = "SNVT Type ";
            this.lbType.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lbName
            // 
            this.lbName.Location = new System.Drawing.Point(0, 55);
            this.lbName.Name = "lbName";
            this.lbName.Size = new System.Drawing.Size(95, 20);
            this.lbName.TabIndex = 4;
            this.lbName.Text = "LON Name ";
            this.lbName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lbMeasureValue
            // 
            this.lbMeasureValue.Location = new System.Drawing.Point(180, 103);
            this.lbMeasureValue.Name = "lbMeasureValue";
            this.lbMeasureValue.Size = new System.Drawing.Size(50, 20);
            this.lbMeasureValue.TabIndex = 9;
            this.lbMeasureValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lbMeasureValue.Visible = false;
            // 
            // lbAnyChange
            // 
            this.lbAnyChange.Location = new System.Drawing.Point(181, 128);
            this.lbAnyChange.Name = "lbAnyChange";
            this.lbAnyChange.Size = new System.Drawing.Size(85, 20);
            this.lbAnyChange.TabIndex = 7;
            this.lbAnyChange.Text = "At any change";
            this.lbAnyChange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lbAnyChange.Visible = false;
            // 
            // txtValue
            // 
            this.txtValue.Location = new System.Drawing.Point(100, 103);
            this.txtValue.Name = "txtValue";
            this.txtValue.Size = new System.Drawing.Size(75, 20);
            this.txtValue.TabIndex = 8;
            this.txtValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lbValue
            // 
            this.lbValue.Location = new System.Drawing.Point(0, 103);
            this.lbValue.Name = "lbValue";
            this.lbValue.Size = new System.Drawing.Size(95, 20);
            this.lbValue.TabIndex = 6;
            this.lbValue.Text = "Value ";
            this.lbValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // cbStorageClass
            // 
            this.cbStorageClass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbStorageClass.FormattingEnabled = true;
            this.cbStorageClass.Location = new System.Drawing.Point(100, 5);
            this.cbStorageClass.Name = "cbStorageClass";
            this.cbStorageClass.Size = new System.Drawing.Size(220, 21);
            this.cbStorageClass.TabIndex = 1;
            this.cbStorageClass.SelectedIndexChanged += new System.EventHandler(this.cbStorageClass_OnSelectedIndexChanged);
            // 
            // cbSNVTType
            // 
            this.cbSNVTType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSNVTType.FormattingEnabled = true;
            this.cbSNVTType.Location = new System.Drawing.Point(100, 30);
            this.cbSNVTType.Name = "cbSNVTType";
            this.cbSNVTType.Size = new System.Drawing.Size(220, 21);
            this.cbSNVTType.TabIndex = 3;
            this.cbSNVTType.SelectedIndexChanged += new System.EventHandler(this.cbSNVTType_OnSelectedIndexChanged);
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(100, 55);
            this.txtName.MaxLength = 32;
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(220, 20);
            this.txtName.TabIndex = 5;
            // 
            // btnConfirm
            // 
            this.btnConfirm.Location = new System.Drawing.Point(165, 153);
            this.btnConfirm.Name = "btnConfirm";
            this.btnConfirm.Size = new System.Drawing.Size(75, 25);
            this.btnConfirm.TabIndex = 12;
            this.btnConfirm.Text = "OK";
            this.btnConfirm.Click += new System.EventHandler(this.btnConfirm_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(245, 153);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 25);
            this.btnCancel.TabIndex = 13;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lbIndex
            // 
            this.lbIndex.Location = new System.Drawing.Point(0, 128);
            this.lbIndex.Name = "lbIndex";
            this.lbIndex.Size = new System.Drawing.Size(95, 20);
            this.lbIndex.TabIndex = 10;
            this.lbIndex.Text = "Index";
            this.lbIndex.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtIndex
            // 
            this.txtIndex.Location = new System.Drawing.Point(100, 128);
            this.txtIndex.Name = "txtIndex";
            this.txtIndex.Size = new System.Drawing.Size(75, 20);
            this.txtIndex.TabIndex = 11;
            this.txtIndex.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtIndex.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // lbNotRequired
            // 
            this.lbNotRequired.Location = new System.Drawing.Point(181, 103);
            this.lbNotRequired.Name = "lbNotRequired";
            this.lbNotRequired.Size = new System.Drawing.Size(85, 20);
            this.lbNotRequired.TabIndex = 14;
            this.lbNotRequired.Text = "Not required";
            this.lbNotRequired.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lbNotRequired.Visible = false;
            // 
            // cbFuncBlock
            // 
            this.cbFuncBlock.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbFuncBlock.FormattingEnabled = true;
            this.cbFuncBlock.Location = new System.Drawing.Point(100, 79);
            this.cbFuncBlock.Name = "cbFuncBlock";
            this.cbFuncBlock.Size = new System.Drawing.Size(220, 21);
            this.cbFuncBlock.TabIndex = 15;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(0, 80);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(95, 20);
            this.label1.TabIndex = 16;
            this.label1.Text = "Functional Block";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // ManageNetworkItemForm
            // 
            this.AcceptButton = this.btnConfirm;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(324, 193);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cbFuncBlock);
            this.Controls.Add(this.lbNotRequired);
            this.Controls.Add(this.txtIndex);
            this.Controls.Add(this.lbIndex);
            this.Controls.Add(this.lbMeasureValue);
            this.Controls.Add(this.lbAnyChange);
            this.Controls.Add(this.txtValue);
            this.Controls.Add(this.lbValue);
            this.Controls.Add(this.cbStorageClass);
            this.Controls.Add(this.lbClass);
            this.Controls.Add(this.cbSNVTType);
            this.Controls.Add(this.lbType);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.lbName);
            this.Controls.Add(this.btnConfirm);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ManageNetworkItemForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Manage Network Point";
            ((System.ComponentModel.ISupportInitialize)(this.txtValue)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtIndex)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
