/*
 * Represents one controller as a grid row whose first two cells are read-only text holding the
 * controller's name and then its MAC address, added in that order by the constructor. Callers then
 * put value cells into existing column slots with BuildValueCell or BuildNACell. Value cells are
 * bound to an object by its type, and the NA cell is plain red text. Validate asks every bound
 * cell to refresh itself. The UnRegister methods detach bound cells from their objects' change
 * events once the row is no longer wanted.
 */
using System;
using System.Windows.Forms;
using System.Resources;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine;

using JALBERIO.BACnet.Core;


namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    class DeviceDataGridRow : DataGridViewRow
    {
        protected string KEY_VALUE_UNRELIABLE = "INVALID";
        /// <summary>
        /// Text written into cells built by BuildNACell.
        /// </summary>
        protected string KEY_VALUE_NA = "INVALID";
        /// <summary>
        /// Shown in the address cell when the controller's MAC address converts to an empty string.
        /// </summary>
        protected string KEY_VALUE_MISSING = " - ";

        protected ResourceManager _rsm;
        protected IController _controller;
        protected bool _isHighlighted;
        /// <summary>
        /// Bold font given to every value cell built here; it is set after the cell's constructor
        /// runs, so it replaces the font the cell classes pick for themselves.
        /// </summary>
        protected Font _valueFont = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));

        public DeviceDataGridRow(ResourceManager rsm, IController controller)
        {
            _controller = controller;
            _rsm = rsm;

            _Init();
        }

        public IController Controller { get { return (_controller); } }

        /// <summary>
        /// Setting this recolors only the cells that exist at that moment; a cell later put in
        /// place by a Build method starts with its own default style.
        /// </summary>
        public bool Highlighted
        {
            get { return _isHighlighted; }
            set
            {
                if (value)
                {
                    foreach (DataGridViewCell c in Cells)
                    {
                        c.Style.BackColor = Color.LightSteelBlue;
                    }
                }
                else
                {
                    foreach (DataGridViewCell c in Cells)
                    {
                        c.Style.BackColor = Color.White;
                    }
                }
                _isHighlighted = value;
            }
        }
        /// <summary>
        /// AI, AO and AV objects get a numeric cell, while BI, BO, BV and MSV objects get a combo
        /// cell; any other type returns false and leaves the cell at colIndex untouched.
        /// </summary>
        public bool BuildValueCell(ICommProObject obj, int colIndex)
        {
            bool result = false;

            eBACnetObjectTypes type = obj.Type();
            switch (type)
            {
                case eBACnetObjectTypes.AI:
                case eBACnetObjectTypes.AO:
                case eBACnetObjectTypes.AV:
                    _buildNumericCell(obj, colIndex);
                    result = true;
                    break;
                case eBACnetObjectTypes.BI:
                case eBACnetObjectTypes.BO:
                case eBACnetObjectTypes.BV:
                case eBACnetObjectTypes.MSV:
                    _buildComboCell(obj, colIndex);
                    result = true;
                    break;
                default:
                    break;
            }
            return (result);
        }

        /// <summary>
        /// Always returns true; the column must already exist because the cell is replaced through
        /// the indexer.
        /// </summary>
        public bool BuildNACell(int colIndex)
        {
            bool result = true;

            _buildNaCell(colIndex);

            return (result);
        }

        /// <summary>
        /// Only cells bound to an object are refreshed; the name, address and NA text cells are
        /// skipped.
        /// </summary>
        public void Validate()
        {
            for (int i = 0; i < Cells.Count; i++)
            {
                DataGridViewCell cell = Cells[i];

                if (cell is DeviceObjectNumericCell)
                {
                    ((DeviceObjectNumericCell)cell).Validate();
                }
                else if (cell is DeviceObjectComboCell)
                {
                    ((DeviceObjectComboCell)cell).Validate();
                }
            }
        }

        /// <summary>
        /// Each bound cell subscribes to its object's change event in its constructor, so unless
        /// this is called the object keeps the cell reachable and keeps pushing updates to it.
        /// </summary>
        public void UnRegisterObjectValueChangedEvent()
        {
            for (int i = 0; i < Cells.Count; i++)
            {
                DataGridViewCell cell = Cells[i];

                if (cell is DeviceObjectNumericCell)
                {
                    ((DeviceObjectNumericCell)cell).UnRegisterObjectValueChangedEvent();
                }
                else if (cell is DeviceObjectComboCell)
                {
                    ((DeviceObjectComboCell)cell).UnRegisterObjectValueChangedEvent();
                }
            }
        }

        public void UnRegisterObjectValueChangedEvent(int colIndex)
        {
            // An index outside the row is ignored rather than throwing.
            if ((colIndex >= 0) && (colIndex < Cells.Count))
            {
                DataGridViewCell cell = Cells[colIndex];

                if (cell is DeviceObjectNumericCell)
                {
                    ((DeviceObjectNumericCell)cell).UnRegisterObjectValueChangedEvent();
                }
                else if (cell is DeviceObjectComboCell)
                {
                    ((DeviceObjectComboCell)cell).UnRegisterObjectValueChangedEvent();
                }
            }
        }

        private void _Init()
        {
            // This order fixes the layout: the name is cell 0 and the address is cell 1.
            _buildDeviceNameCell();
            _buildDeviceAddressCell();
        }

        protected void _buildDeviceAddressCell()
        {
            DataGridViewTextBoxCell nameCell = new DataGridViewTextBoxCell();
            nameCell.Style.ForeColor = Color.Black;

            string valueText = _controller.MacAddress.ToString();
            if (valueText == string.Empty)
            {
                valueText = KEY_VALUE_MISSING;
            }
            nameCell.Value = valueText;
            this.Cells.Add(nameCell);

            nameCell.ReadOnly = true;
        }

        protected void _buildDeviceNameCell()
        {
            DataGridViewTextBoxCell nameCell = new DataGridViewTextBoxCell();
            nameCell.Style.ForeColor = Color.Black;

            // Unlike the address, an empty name is shown as it is, with no placeholder.
            string valueText = _controller.Name;

            nameCell.Value = valueText;
            this.Cells.Add(nameCell);

            nameCell.ReadOnly = true;
        }
        private void _buildNumericCell(ICommProObject obj, int colIndex)
        {

            DeviceObjectNumericCell nObj = new DeviceObjectNumericCell(obj);
            nObj.Style.Font = _valueFont;
            // Assigning through the indexer replaces an existing cell, so colIndex must be less
            // than Cells.Count.
            this.Cells[colIndex] = nObj;
        }
        private void _buildComboCell(ICommProObject obj, int colIndex)
        {
            DeviceObjectComboCell dObj = new DeviceObjectComboCell(obj);

            dObj.Style.Font = _valueFont;
            this.Cells[colIndex] = dObj;


        }

        private void _buildNaCell(int colIndex)
        {
            DataGridViewTextBoxCell tCell = new DataGridViewTextBoxCell();

            tCell.Value = KEY_VALUE_NA;
            tCell.Style.ForeColor = Color.Red;
            tCell.Style.Font = _valueFont;
            this.Cells[colIndex] = tCell;

        }
    }
}
