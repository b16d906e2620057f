using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Edits one representation of a numeric point: unit of measure, its label, decimals and
    /// validity range.
    /// </summary>
    public partial class NumericRepresentationEditor : UserControl, ISupportInitialize
    {
        private bool mInitializing = false;
        private INumericDataPoint mPoint;
        private IBaseUnit mConversionUnit;
        private IBaseUnit mTypeBaseUnit;
        private int mMaxDataSize;

        public NumericRepresentationEditor()
        {
            InitializeComponent();
        }

        public event EventHandler StatusChanged;
        public event EventHandler ValidityRangeSelected;
        public event EventHandler UnitOfMeasureChanged;

        public void BeginInit()
        {
            mInitializing = true;
        }

        public void EndInit()
        {
            mInitializing = false;
        }

        public bool ValidityEnabled
        {
            get { return chkValidity.Enabled; }
            set { chkValidity.Enabled = value; }
        }

        public bool IsValidityRangeSelected
        {
            get { return chkValidity.Checked; }
            set { chkValidity.Checked = value; }
        }

        public string UnitName
        {
            get { return lblUnit.Text; }
            set { lblUnit.Text = value; }
        }

        public string UomLabel
        {
            get { return txtUomLabel.Text; }
            set { txtUomLabel.Text = value; }
        }

        public bool UomLabelEnabled
        {
            get { return txtUomLabel.Enabled; }
            set { txtUomLabel.Enabled = value; }
        }

        public int DecimalDigits
        {
            get { return (int)numDecimals.Value; }
            set { numDecimals.Value = Math.Min(Math.Max(value, numDecimals.Minimum), numDecimals.Maximum); }
        }

        public void SetMaxDecimals(int maxDecimals)
        {
            numDecimals.Maximum = maxDecimals;
        }

        public int MaxDataSize
        {
            get { return mMaxDataSize; }
            set { mMaxDataSize = value; }
        }

        public void SetConversionUnit(IBaseUnit unit)
        {
            mConversionUnit = unit;
        }

        public void SetTypeBaseUnit(IBaseUnit unit)
        {
            mTypeBaseUnit = unit;
        }

        /// <summary>
        /// The unit the range is shown in: the selected one, else the one set.
        /// </summary>
        public IBaseUnit GetConversionUnit()
        {
            ISystemUoM selected = SelectedUnitOfMeasure;
            return selected != null ? selected.Unit : mConversionUnit;
        }

        public void SetUnitsOfMeasure(List<ISystemUoM> units, ICharactersInfo charactersInfo, int maxLength)
        {
            cboUnits.Items.Clear();
            foreach (ISystemUoM unit in units)
                cboUnits.Items.Add(new UnitItem(unit));
            txtUomLabel.MaxLength = maxLength;
        }

        public ISystemUoM SelectedUnitOfMeasure
        {
            get
            {
                UnitItem item = cboUnits.SelectedItem as UnitItem;
                return item != null ? item.Unit : null;
            }
            set
            {
                foreach (UnitItem item in cboUnits.Items)
                {
                    if (item.Unit == value)
                        cboUnits.SelectedItem = item;
                }
            }
        }

        public void SetValidityRange(INumericDataPoint point)
        {
            mPoint = point;
            UpdateRange();
        }

        public double RangeMin
        {
            get { return (double)numMin.Value; }
            set { numMin.Value = ToDecimal(value); }
        }

        public double RangeMax
        {
            get { return (double)numMax.Value; }
            set { numMax.Value = ToDecimal(value); }
        }

        /// <summary>
        /// The widest range the point accepts in the selected unit.
        /// </summary>
        public double CompleteRangeMin
        {
            get { return (mPoint != null && SelectedUnitOfMeasure != null) ? mPoint.GetValidityRangeMin(SelectedUnitOfMeasure) : (double)numMin.Minimum; }
        }

        public double CompleteRangeMax
        {
            get { return (mPoint != null && SelectedUnitOfMeasure != null) ? mPoint.GetValidityRangeMax(SelectedUnitOfMeasure) : (double)numMax.Maximum; }
        }

        public void UpdateRange()
        {
            numMin.DecimalPlaces = DecimalDigits;
            numMax.DecimalPlaces = DecimalDigits;
        }

        public bool HasErrors
        {
            get { return RangeMin > RangeMax; }
        }

        private static decimal ToDecimal(double value)
        {
            if (value > (double)decimal.MaxValue / 2) return decimal.MaxValue / 2;
            if (value < (double)decimal.MinValue / 2) return decimal.MinValue / 2;
            return (decimal)value;
        }

        private void OnStatusChanged(object sender, EventArgs e)
        {
            if (mInitializing) return;
            UpdateRange();
            if (StatusChanged != null)
                StatusChanged(this, EventArgs.Empty);
        }

        private void chkValidity_CheckedChanged(object sender, EventArgs e)
        {
            if (mInitializing) return;
            if (chkValidity.Checked && ValidityRangeSelected != null)
                ValidityRangeSelected(this, EventArgs.Empty);
            OnStatusChanged(sender, e);
        }

        private void cboUnits_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (mInitializing) return;
            if (UnitOfMeasureChanged != null)
                UnitOfMeasureChanged(this, EventArgs.Empty);
            OnStatusChanged(sender, e);
        }

        private class UnitItem
        {
            public readonly ISystemUoM Unit;

            public UnitItem(ISystemUoM unit)
            {
                Unit = unit;
            }

            public override string ToString()
            {
                return Unit.Unit != null ? Unit.Unit.Label : Unit.System.ToString();
            }
        }
    }
}
