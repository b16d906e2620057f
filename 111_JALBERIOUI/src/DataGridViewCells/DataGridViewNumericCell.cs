using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace JALBERIO.UI.DataGridViewCells
{
    /// <summary>
    /// Text cell edited through NumericCellEditingControl: only the keys of its value type are
    /// taken, and the value is brought into MinimumValue..MaximumValue when the editor is left.
    /// </summary>
    public class DataGridViewNumericCell : DataGridViewTextBoxCell
    {
        private Type _valueType;
        private object _MaxValue = short.MaxValue;
        private object _MinValue = short.MinValue;

        public DataGridViewNumericCell(Type valueType)
        {
            _valueType = valueType;
        }

        public object MaximumValue
        {
            get { return _MaxValue; }
            set { _MaxValue = value; }
        }

        public object MinimumValue
        {
            get { return _MinValue; }
            set { _MinValue = value; }
        }

        public override Type EditType
        {
            get { return typeof(Controls.NumericCellEditingControl); }
        }

        public override Type ValueType
        {
            get { return _valueType; }
        }

        public override object ParseFormattedValue(object formattedValue, DataGridViewCellStyle cellStyle, TypeConverter formattedValueTypeConverter, TypeConverter valueTypeConverter)
        {
            // Mono would parse with the converter of the text the cell holds and take any text.
            return base.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter ?? TypeDescriptor.GetConverter(_valueType));
        }

        public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
        {
            // Mono's text box cell puts its own text box in place of the editor made from EditType;
            // there the grid prepares the editor itself after this call, but for its text.
            if (Type.GetType("Mono.Runtime") == null)
                base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);

            Controls.NumericCellEditingControl el = (Controls.NumericCellEditingControl)DataGridView.EditingControl;
            el.Text = Convert.ToString(initialFormattedValue);
            el.SetMaximumValue(this.MaximumValue);
            el.SetMinimumValue(this.MinimumValue);
            el.SetValueType(_valueType);
        }
    }
}
