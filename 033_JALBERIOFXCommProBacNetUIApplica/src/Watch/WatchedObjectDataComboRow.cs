/*
 * A watch-grid row for binary and multi-state BACnet objects, whose value cell is an editable
 * drop-down of state names instead of a number. The base constructor calls the overridden build
 * step, which fills the list from the object's state-text properties and selects the entry for the
 * present value. On each refresh, the value override first rebuilds the list when the object's
 * texts or state count no longer match it. It then maps the integer present value to an entry:
 * binary values count from 0 and multi-state values from 1.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using System.Drawing;
using JALBERIO.UI.DataGridViewCells;
using System.Resources;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    /// <summary>
    /// This class represents a row in the <see cref="WatchedObjectDataGridView"/> control.
    /// </summary>
    class WatchedObjectDataComboRow : WatchedObjectDataRow
    {

        /// <summary>
        /// Creates a row that contains a watch item for the specified <see cref="ICommProObject"/>.
        /// </summary>
        /// <param name="rsm">The resource manager.</param>
        /// <param name="obj">The owner of this row.</param>
        public WatchedObjectDataComboRow(ResourceManager rsm, ICommProObject obj)
            : base(rsm, obj)
        {
        }

        /// <summary>
        /// Builds the cell that contains the selectable states.
        /// </summary>
        protected override void _BuildValueCell()
        {
            // An editable combo cell in the same bold font as the numeric row, so the user picks a
            // state name instead of typing a number.
            DataGridViewComboBoxCell cell = new DataGridViewComboBoxCell();
            cell.ReadOnly = false;
            cell.Style.Font = new Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
  
            // This is stored before the list is filled because _UpdateValue casts _valueCell to a
            // combo cell and reads its items.
            _valueCell = cell;

            // An object that is not yet explored has no state texts, so the list holds only the
            // placeholder. A later _UpdateValue rebuilds the list because the placeholder fails
            // its match checks.
            if (_obj.IsExplored)
            {
                string[] states = _GetStates();

                cell.Items.AddRange(states);
                _valueCell.Value = _UpdateValue();
            }
            else
            {
                cell.Items.Add(KEY_VALUE_INVALID);
                _valueCell.Value = KEY_VALUE_INVALID;
            }

            Cells.Add(_valueCell);
        }

        protected override string _UpdateValue()
        {
            string val = string.Empty;
            // PresentValue arrives as text and is read as a state index, for example "1" for an
            // active binary object.
            int indx = Convert.ToInt32(_obj[eBACnetPropertyIdentifier.PresentValue].Value);
            switch (_obj.Type())
            {
                case eBACnetObjectTypes.BI:
                case eBACnetObjectTypes.BO:
                case eBACnetObjectTypes.BV:
                    {
                        DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)_valueCell;
                        
                        // The list is rebuilt when its first entry differs from the current
                        // InactiveText, ignoring case. For example, list ["off","on"] with
                        // InactiveText "Off" is kept, while a text changed to "Stopped" refetches
                        // both entries.
                        string iuString = _obj[eBACnetPropertyIdentifier.InactiveText].Value.ToLower();
                        string iuString2 = string.Empty;
                        if (cell.Items.Count > 0)
                        {
                            iuString2 = ((string)cell.Items[0]).ToLower();
                        }

                        if (iuString.CompareTo(iuString2) != 0)
                        {
                            cell.Items.Clear();
                            cell.Items.AddRange(_GetStates());
                        }

                        // Binary values index from 0: with ["Off","On"], a present value of 1
                        // gives "On".
                        if (indx <= ((DataGridViewComboBoxCell)_valueCell).Items.Count)
                            val = ((DataGridViewComboBoxCell)_valueCell).Items[indx].ToString();
                    }
                    break;

                case eBACnetObjectTypes.MSV:
                    {
                        DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)_valueCell;

                        //Always synchronize the States with the States property
                        int noOfStates = Convert.ToInt32(_obj[eBACnetPropertyIdentifier.NumberOfStates].Value);
                        // The list is rebuilt when its entry count differs from NumberOfStates or
                        // it still holds only the unexplored placeholder.
                        if ((cell.Items.Count != noOfStates) || cell.Items[0].ToString() == KEY_VALUE_INVALID)
                        {
                            cell.Items.Clear();
                            cell.Items.AddRange(_GetStates());
                        }

                        // Multi-state values count from 1, and 0 shows the first state. For
                        // example, with ["Low","Mid","High"], both 0 and 1 give "Low" and 3 gives
                        // "High".
                        if(indx == 0)
                        {
                            indx = 1; //set to default
                        }
                        if (indx <= cell.Items.Count)
                            val = cell.Items[indx-1].ToString();
                    }
                    break;
            }

            return val;
        }

        /// <summary>
        /// State names carry their own meaning, so the units column only shows the placeholder.
        /// </summary>
        protected override string _UpdateUoM()
        {
            return KEY_VALUE_INVALID;
        }

        //helper function to obtain the most current possible states
        private string[] _GetStates()
        {
            // This stays null for other types, and for a multi-state object supporting neither
            // StateText nor NumberOfStates.
            string[] states = null;

            switch (_obj.Type())
            {
                case eBACnetObjectTypes.BI:
                case eBACnetObjectTypes.BO:
                case eBACnetObjectTypes.BV:
                    {
                        // Both texts must be supported; otherwise the labels "0" and "1" are used.
                        bool isSupported = _obj[eBACnetPropertyIdentifier.InactiveText].CommissioningQualifiers.IsSupported;
                        isSupported &= _obj[eBACnetPropertyIdentifier.ActiveText].CommissioningQualifiers.IsSupported;

                        if (isSupported)
                        {
                            string text0 = _obj[eBACnetPropertyIdentifier.InactiveText].Value;
                            string text1 = _obj[eBACnetPropertyIdentifier.ActiveText].Value;
                            states = new string[2] { text0, text1 };

                            for (int i = 0; i < states.Length; i++)
                            {
                                // Empty or dash texts fall back to their position: InactiveText ""
                                // and ActiveText "On" give ["0","On"].
                                if (states[i] == string.Empty || states[i] == "-")
                                    states[i] = i.ToString();
                            }
                        }
                        else
                        {
                            string[] dr = { "0", "1" };
                            states = dr;
                        }
                        break;
                    }
                    

                case eBACnetObjectTypes.MSV:
                    {
                        bool isSupported = _obj[eBACnetPropertyIdentifier.StateText].CommissioningQualifiers.IsSupported;

                        if (isSupported)
                        {
                            // Get the state text
                            string stateText = _obj[eBACnetPropertyIdentifier.StateText].Value;
                            // Comma-separated text gives one entry per state: "Low,,High" becomes
                            // ["Low","","High"], and the blank entry is then filled with "2".
                            char[] delimiters = { ',' };

                            // Parse the state text into an array
                            states = stateText.Split(delimiters);

                            //If no state text is discovered, simply populate with the number
                            for (int i = 0; i < states.Length; i++)
                            {
                                if (states[i] == string.Empty)
                                    states[i] = (i + 1).ToString();
                            }
                        }
                        else if (_obj[eBACnetPropertyIdentifier.NumberOfStates].CommissioningQualifiers.IsSupported)
                        {
                            // Without state texts, entries are numbered from 1 to match the
                            // 1-based present value, so 3 states give ["1","2","3"].
                            int noOfStates = Convert.ToInt32(_obj[eBACnetPropertyIdentifier.NumberOfStates].Value);
                            states = new string[noOfStates];
                            for(int i = 0; i<noOfStates; i++)
                            {
                                int strInx = i + 1;
                                states[i] = strInx.ToString();
                            }
                        }
                        
                        break;
                    }
            }

            return states;
        }
    }
}
