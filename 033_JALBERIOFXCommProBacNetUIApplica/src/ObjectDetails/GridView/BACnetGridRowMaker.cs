/*
 * Turns one BACnet property of an object into rows for a tree-like grid: a parent row plus, for
 * bit strings and arrays, one child row per element, all appended to the caller's list.
 * BuildAndAddRow stores the owning object and the target list in fields of the single shared
 * instance. _buildAndAddRowData then picks a builder by property identifier and, for some
 * properties, by object type. The builders load values from the object model unless the object's
 * FailureState is true, and enum dropdown choices come from the object's state-text or
 * active/inactive-text properties.
 */
using System;
using System.Collections.Generic;

// BCL C# Local Packages
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities;
using JALBERIO.BACnet.Core;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView 
{
    public class BACnetGridRowMaker
    {
        /// <summary>
        /// The constructor is protected, so outside code gets this instance through Instance(), and
        /// a subclass can override _buildAndAddRowData.
        /// </summary>
        private static BACnetGridRowMaker _instance;
        /// <summary>
        /// Set on every BuildAndAddRow call and read by all the builders. Because the instance is
        /// shared, it keeps the last owner until the next call, and that is what GetCommProObject
        /// returns.
        /// </summary>
        private ICommProObject _commProObj;
        private VisitableList<BACnetGridRow> _bacnetGridRows;

        // constructor
        protected BACnetGridRowMaker() {}

        /// <summary>
        /// Creates the instance on the first call and returns that same object on every later call.
        /// </summary>
        public static BACnetGridRowMaker Instance()
        {
            if (_instance == null) {
                _instance = new BACnetGridRowMaker();
            }

            return _instance;
        }
            
        /// <summary>
        /// Returns only the parent row; any child rows are appended to bacnetGridRows right after
        /// it, each pointing back to the parent, so the list reads parent first, then children.
        /// </summary>
        public BACnetGridRow BuildAndAddRow(VisitableList<BACnetGridRow> bacnetGridRows, BACnetProperty prop, ICommProObject commProObjOwner)
        {
            BACnetGridRow parentRow = null;
            _commProObj = commProObjOwner;
            _bacnetGridRows = bacnetGridRows;

            parentRow = _buildAndAddRowData(prop);

            return parentRow;
        }

        public ICommProObject GetCommProObject()
        {
            return _commProObj;
        }

        // builds the appropriate row base on property identifier
        protected virtual BACnetGridRow _buildAndAddRowData(BACnetProperty prop)
        {
            BACnetGridRow bacnetRow = null;

            // Identifiers are tested in this order; anything unmatched, including PresentValue,
            // priority array or polarity on unlisted object types, falls through to a single plain
            // row.
            if (prop.BACnetPropertyIdentifier == 111) {
                bacnetRow = _buildStatusFlagRowData(prop);

            } else if (prop.BACnetPropertyIdentifier == 1 || // event enable 
                       prop.BACnetPropertyIdentifier == 0 || // ack transitions
                       prop.BACnetPropertyIdentifier == 35) { // event transitions bits 
                bacnetRow = _buildEventTransitionBitsRowData(prop);

            } else if (prop.BACnetPropertyIdentifier == 81) {// out of service
                bacnetRow = _buildOutOfServiceRowData(prop);

            } else if (prop.BACnetPropertyIdentifier == (byte)eBACnetPropertyIdentifier.PresentValue) {
                // For PresentValue the editor depends on the object type: MSV gets its state
                // texts, BV/BI/BO get their inactive/active texts, Calendar gets a False/True
                // list, and any other type gets a plain row.
                if (_commProObj.Type() == eBACnetObjectTypes.MSV) {
                    bacnetRow = _buildEnumMSRowData(prop);
                } else if (_commProObj.Type() == eBACnetObjectTypes.BV ||
                           _commProObj.Type() == eBACnetObjectTypes.BI ||
                           _commProObj.Type() == eBACnetObjectTypes.BO) {
                    bacnetRow = _buildEnumBinaryRowData(prop);
                } else if (_commProObj.Type() == eBACnetObjectTypes.Calendar) {
                    bacnetRow = _buildEnumBooleanRowData(prop);
                } else {
                    bacnetRow = _buildRowData(prop);
                }

            } else if (prop.BACnetPropertyIdentifier == 130 ||
                       prop.BACnetPropertyIdentifier == 86 ||
                       prop.BACnetPropertyIdentifier == 110) {
                // Identifiers 130, 86 and 110 use the analog array builder for every object type,
                // giving a parent plus one child per name the converter returns.
                bacnetRow = _buildPriorityArrayAVRowData(prop);

            } else if (prop.BACnetPropertyIdentifier == 87) {// priority array
                // Analog objects get plain child rows, MSV gets enum child rows with state texts,
                // and binary objects get enum child rows with inactive/active texts.
                if (_commProObj.Type() == eBACnetObjectTypes.AI ||
                    _commProObj.Type() == eBACnetObjectTypes.AO ||
                    _commProObj.Type() == eBACnetObjectTypes.AV) {
                    bacnetRow = _buildPriorityArrayAVRowData(prop);
                } else if (_commProObj.Type() == eBACnetObjectTypes.MSV) { 
                    bacnetRow = _buildPriorityArrayMultiStateRowData(prop);
                } else if (_commProObj.Type() == eBACnetObjectTypes.BV ||
                           _commProObj.Type() == eBACnetObjectTypes.BO ||
                           _commProObj.Type() == eBACnetObjectTypes.BI) { 
                    bacnetRow = _buildPriorityArrayBinaryRowData(prop);
                } else {
                    bacnetRow = _buildRowData(prop);
                }

            } else if (prop.BACnetPropertyIdentifier == 104) {//polarity
                // Only BV and BO get the binary dropdown here; BI is not listed and falls to a
                // plain row.
                if (_commProObj.Type() == eBACnetObjectTypes.BV ||
                    _commProObj.Type() == eBACnetObjectTypes.BO) { 
                    bacnetRow = _buildEnumBinaryRowData(prop);
                } else if (_commProObj.Type() == eBACnetObjectTypes.MSV) { 
                    bacnetRow = _buildEnumMSRowData(prop);
                } else {
                    bacnetRow = _buildRowData(prop);
                }
            } else {
                bacnetRow = _buildRowData(prop);
            }

            return bacnetRow;
        }

        // Not supported object: disable the cell and set the backcolor to silver
        private void _disableUnsupportedProperty(JALBERIOGridRow gridRow)
        {
            // Only the second cell, index 1, is turned silver; a row with one cell or none is left
            // unchanged.
            if (gridRow.Cells.Count > 1) {
                System.Windows.Forms.DataGridViewCell dataGridViewCell = gridRow.Cells[1];
                System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle = dataGridViewCell.Style;
                dataGridViewCellStyle.BackColor = System.Drawing.Color.Silver;
            }
        }

        // status flag: parent and 4 children (bit string)
        private BACnetGridRow _buildStatusFlagRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null; ;

            UIBaseRowData baseRowData = new UIBaseRowData(prop);
            // The parent's value is loaded even when FailureState is true; only the child rows
            // check that flag.
            baseRowData.UpdateFromObjectModel();
            parentRow = new BACnetGridRow(null, baseRowData);
            _bacnetGridRows.Add(parentRow);

            // The converter must return at least four names, because the loop below indexes
            // propNames by image position 0 to 3.
            string[] propNames = UIPropertyTableConverter.Instance().GetUIFormatValuesList(_commProObj, prop);

            System.Drawing.Image[] listImages = new System.Drawing.Image[4];
            JALBERIO.FXCommProBacNet.UI.Application.Graphics.ImageListBuilder bacnetImageListBuilder = 
                JALBERIO.FXCommProBacNet.UI.Application.Graphics.ImageListBuilder.Instance();
            listImages[0] = bacnetImageListBuilder.GetStateImage(JALBERIO.FXCommProBacNet.UI.Application.Graphics.ImageListBuilder.eStatusIconKey.InAlarm);
            listImages[1] = bacnetImageListBuilder.GetStateImage(JALBERIO.FXCommProBacNet.UI.Application.Graphics.ImageListBuilder.eStatusIconKey.Fault);
            listImages[2] = bacnetImageListBuilder.GetStateImage(JALBERIO.FXCommProBacNet.UI.Application.Graphics.ImageListBuilder.eStatusIconKey.Overridden);
            listImages[3] = bacnetImageListBuilder.GetStateImage(JALBERIO.FXCommProBacNet.UI.Application.Graphics.ImageListBuilder.eStatusIconKey.OutOfService);

            // Child i is built with bit position i and the image at the same index: in-alarm,
            // fault, overridden, then out-of-service.
            for (int i = 0; i < listImages.Length; i++) {
                UIChildRowBitString childData = new UIChildRowBitString(prop, i, listImages[i]);
                childData.PropertyName(propNames[i]);

                BACnetGridRow childRow = new BACnetGridRow(parentRow, childData);
                if (_commProObj.FailureState != true) {
                    childRow.UpdateFromObjectModel();
                }
                _bacnetGridRows.Add(childRow);
            }

            return parentRow;
        }

       
        // event transition bits: parent and 3 children (bit string)
        private BACnetGridRow _buildEventTransitionBitsRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null; 

            UIBaseRowData baseRowData = new UIBaseRowData(prop);
            baseRowData.UpdateFromObjectModel();
            parentRow = new BACnetGridRow(null, baseRowData);
            _bacnetGridRows.Add(parentRow);
            string[] propNames = UIPropertyTableConverter.Instance().GetUIFormatValuesList(_commProObj, prop);

            // Unlike status flags, the number of children follows the converter's name count, and
            // the children carry no icons.
            for (int i = 0; i < propNames.Length; i++) {
                UIChildRowBitString childData = new UIChildRowBitString(prop, i);
                childData.PropertyName(propNames[i]);
                BACnetGridRow childRow = new BACnetGridRow(parentRow, childData);
                if (_commProObj.FailureState != true) {
                    childRow.UpdateFromObjectModel();
                }
                _bacnetGridRows.Add(childRow);
            }

            return parentRow;
        }

        // enum ms (absolutely commissionable property)
        private BACnetGridRow _buildEnumMSRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null;

            // for editor's dropdown list
            List<string> enumMSVal = _getMSVStateString(_commProObj);

            UIEnumRowData enumRowData = new UIEnumRowData(enumMSVal, prop);
            parentRow = new BACnetGridRow(null, enumRowData);
            if (_commProObj.FailureState != true) {
                // There is no catch around this update, so an exception from it propagates out of
                // BuildAndAddRow.
                enumRowData.UpdateFromObjectModel();
            }
            _bacnetGridRows.Add(parentRow);

            return parentRow;
        }

        // enum binary (absolutely commissionable property)
        private BACnetGridRow _buildEnumBinaryRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null;

            // for editor's dropdown list
            List<string> enumBVState = _getBVStateString(_commProObj);

            UIEnumRowData enumRowData = new UIEnumRowData(enumBVState, true, prop);
            parentRow = new BACnetGridRow(null, enumRowData);
            // If the current value has no matching dropdown text, the update throws
            // ArgumentOutOfRangeException. Setting FailureState then stops value loading in every
            // later builder for this object, and this row is still added.
            try {
                if (_commProObj.FailureState != true) {
                    enumRowData.UpdateFromObjectModel();
                }
            } catch (ArgumentOutOfRangeException) {
                // there is no dropdown list item that contains the string representation the bacnet value
                _commProObj.FailureState = true;
            }
            _bacnetGridRows.Add(parentRow);

            return parentRow;
        }

        // enum boolean (absolutely commissionable property)
        private BACnetGridRow _buildEnumBooleanRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null; 

            // for editor's dropdown list
            List<string> enumVal = new List<string>();
            enumVal.Add(BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_FALSE));
            enumVal.Add(BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_TRUE));

            UIEnumRowData enumRowData = new UIEnumRowData(enumVal, true, prop);
            parentRow = new BACnetGridRow(null, enumRowData);
            // Handled the same way as the binary builder: a value outside False/True marks the
            // object failed instead of aborting row building.
            try {
                if (_commProObj.FailureState != true) {
                    enumRowData.UpdateFromObjectModel();
                }
            } catch (ArgumentOutOfRangeException) {
                // there is no dropdown list item that contains the string representation the bacnet value
                _commProObj.FailureState = true;
            }
            _bacnetGridRows.Add(parentRow);

            return parentRow;
        }

        // out of service 
        private BACnetGridRow _buildOutOfServiceRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null; 

            // False is added before True, the same order the Calendar present-value builder uses;
            // unlike that builder, the update below has no catch.
            List<string> enumVal = new List<string>();
            enumVal.Add(BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_FALSE));
            enumVal.Add(BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_TRUE));

            UIEnumRowData enumRowData = new UIEnumRowData(enumVal, true, prop);
            parentRow = new BACnetGridRow(null, enumRowData);
            if (_commProObj.FailureState != true) {
                enumRowData.UpdateFromObjectModel();
            }
            _bacnetGridRows.Add(parentRow);

            return parentRow;
        }

        /// <summary>
        /// Default builder: one row with no children, used for every property not routed elsewhere.
        /// </summary>
        private BACnetGridRow _buildRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null; 

            UIBaseRowData baseRowData = new UIBaseRowData(prop);
            parentRow = new BACnetGridRow(null, baseRowData);
            if (_commProObj.FailureState != true) {
                baseRowData.UpdateFromObjectModel();
            }
            _bacnetGridRows.Add(parentRow);

            return parentRow;
        }

        //  priority array (multi-state value)
        private BACnetGridRow _buildPriorityArrayMultiStateRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null; 

            // for editor's dropdown list
            List<string> enumMSVal = _getMSVStateString(_commProObj);

            // One state list feeds the parent and every child, so every priority slot offers the
            // same dropdown choices.
            UIEnumArrayRowData uiEnumRowData = new UIEnumArrayRowData(enumMSVal, prop);
            parentRow = new BACnetGridRow(null, uiEnumRowData);
            if (_commProObj.FailureState != true) {
                uiEnumRowData.UpdateFromObjectModel();
            }
            _bacnetGridRows.Add(parentRow);
            string[] propNames = UIPropertyTableConverter.Instance().GetUIFormatValuesList(_commProObj, prop);

            for (int i = 0; i < propNames.Length; i++) {
                // Each child gets the shared list and its position i, and is labelled with the
                // converter's name for that position.
                UIEnumChildPriorityArrayRow priorArrayData = new UIEnumChildPriorityArrayRow(enumMSVal, false, prop, i); 
                priorArrayData.PropertyName(propNames[i]);
                BACnetGridRow childRow = new BACnetGridRow(parentRow, priorArrayData);
                if (_commProObj.FailureState != true) {
                    childRow.UpdateFromObjectModel();
                }
                _bacnetGridRows.Add(childRow);
            }

            return parentRow;
        }

        // priority array (binary value)
        private BACnetGridRow _buildPriorityArrayBinaryRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null; 

            // for editor's dropdown list
            List<string> enumMSVal = _getBVStateString(_commProObj);

            UIEnumArrayRowData uiEnumRowData = new UIEnumArrayRowData(enumMSVal, true, prop);
            parentRow = new BACnetGridRow(null, uiEnumRowData);
            if (_commProObj.FailureState != true) {
                uiEnumRowData.UpdateFromObjectModel();
            }
            _bacnetGridRows.Add(parentRow);
            string[] propNames = UIPropertyTableConverter.Instance().GetUIFormatValuesList(_commProObj, prop);

            for (int i = 0; i < propNames.Length; i++) {
                UIEnumChildPriorityArrayRow priorArrayData = 
                    new UIEnumChildPriorityArrayRow(enumMSVal, true, prop, i); 
                priorArrayData.PropertyName(propNames[i]);
                BACnetGridRow childRow = new BACnetGridRow(parentRow, priorArrayData);
                if (_commProObj.FailureState != true) {
                    childRow.UpdateFromObjectModel();
                }
                _bacnetGridRows.Add(childRow);
            }

            return parentRow;
        }

        // priority array (analog objects) and other array properties
        private BACnetGridRow _buildPriorityArrayAVRowData(BACnetProperty prop)
        {
            BACnetGridRow parentRow = null; 

            UIBaseRowData uiRowData = new UIBaseRowData(prop);
            if (_commProObj.FailureState != true) {
                uiRowData.UpdateFromObjectModel();
            }
            parentRow = new BACnetGridRow(null, uiRowData);
            _bacnetGridRows.Add(parentRow);

            // Adds one child row per entry in the converter's list, each labelled with that entry.
            string[] priorArrayArrayNbr = UIPropertyTableConverter.Instance().GetUIFormatValuesList(_commProObj, prop);
            for (int i = 0; i < priorArrayArrayNbr.Length; i++) {
                UIChildPriorityArrayRow priorArrayData = new UIChildPriorityArrayRow(prop, i); 
                priorArrayData.PropertyName(priorArrayArrayNbr[i]);
                BACnetGridRow childRow = new BACnetGridRow(parentRow, priorArrayData);
                if (_commProObj.FailureState != true) {
                    childRow.UpdateFromObjectModel();
                }
                _bacnetGridRows.Add(childRow);
            }

            return parentRow;
        }

        private List<string> _getMSVStateString(ICommProObject icommProObj)
        {
            List<string> listMSV = new List<string>();
            string[] propNames = null;
            int NbrOfStates = 0;
            // State names come from StateText when it is supported, otherwise the numbers 1 to
            // NumberOfStates, otherwise a single "-" entry.
            if (icommProObj[eBACnetPropertyIdentifier.StateText].CommissioningQualifiers.IsSupported) {
                // Splitting on commas means a state text that itself contains a comma becomes two
                // entries.
                propNames = icommProObj[eBACnetPropertyIdentifier.StateText].Value.Split(',');
            } else if (icommProObj[eBACnetPropertyIdentifier.NumberOfStates].CommissioningQualifiers.IsSupported) {
                // A non-numeric value makes Convert.ToInt32 throw FormatException, and zero gives
                // an empty list. For example, "3" gives 1, 2, 3.
                NbrOfStates = Convert.ToInt32(icommProObj[eBACnetPropertyIdentifier.NumberOfStates].Value);
                propNames = new string[NbrOfStates];
                for (int i = 0; i < NbrOfStates; i++) {
                    int j = i + 1;
                    propNames[i] = j.ToString();
                }
            } else {
                propNames = new string[1];
                propNames[0] = "-";
            }

            string txtMSV = null;
            for (int i = 0; i < propNames.Length; i++) {
                // Empty entries are replaced by their one-based position, so "Off,,Auto" becomes
                // Off, 2, Auto.
                if (propNames[i] == string.Empty) {
                    txtMSV = (i + 1).ToString();
                } else {
                    txtMSV = propNames[i];
                }
                listMSV.Add(txtMSV);
            }
            return listMSV;
        }

        private List<string> _getBVStateString(ICommProObject icommProObj)
        {
            List<string> listBV = new List<string>();
            // Reads the _commProObj field set by BuildAndAddRow. The texts are used only when both
            // ActiveText and InactiveText are supported, and the non-short-circuit & still
            // evaluates both lookups.
            bool txtAvailable = _commProObj[eBACnetPropertyIdentifier.ActiveText].CommissioningQualifiers.IsSupported;
            txtAvailable = txtAvailable & _commProObj[eBACnetPropertyIdentifier.InactiveText].CommissioningQualifiers.IsSupported;
            string txtBV = string.Empty;
            if (txtAvailable) {
                // Inactive goes first at index 0 and Active at index 1, and an empty text falls
                // back to "0" or "1". For example, inactive "" and active "On" give 0, On.
                txtBV = _commProObj[eBACnetPropertyIdentifier.InactiveText].Value;
                txtBV = txtBV.Length > 0 ? txtBV : "0";
                listBV.Add(txtBV);
                txtBV = _commProObj[eBACnetPropertyIdentifier.ActiveText].Value;
                txtBV = txtBV.Length > 0 ? txtBV : "1";
                listBV.Add(txtBV);
            } else {
                // Without both texts the list is just "0" then "1", in the same
                // inactive-then-active order.
                txtBV = "0";
                listBV.Add(txtBV);
                txtBV = "1";
                listBV.Add(txtBV);
            }
            return listBV;
        }        
    }
}
