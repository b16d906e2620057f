/*
 * Holds the column layout for a default line: label text starting at column zero, then a value
 * field at a given column and width. The numeric variant adds a decimal digit count and a
 * UomColumn. All values are fixed at construction except UomColumn, which has a setter.
 */
namespace JALBERIO.FX.Displays.Defaults
{
    internal class DefaultRepresentation
    {
        private int _textColumn;
        private int _textSize;
        private int _valueColumn;
        private int _valueSize;

        public DefaultRepresentation(int valueColumn, int valueSize)
        {
            _textColumn = 0;
            // The text width is derived from the value column, so valueColumn 10 gives TextColumn
            // 0 and TextSize 9, and valueColumn 0 gives -1.
            _textSize = valueColumn - 1;
            _valueColumn = valueColumn;
            _valueSize = valueSize;
        }

        public int TextColumn
        {
            get { return _textColumn; }
        }

        public int TextSize
        {
            get { return _textSize; }
        }

        public int ValueColumn
        {
            get { return _valueColumn; }
        }

        public int ValueSize
        {
            get { return _valueSize; }
        }
    }

    internal class NumericDefaultRepresentation : DefaultRepresentation
    {
        private int _decimalDigits;
        private int _uomColumn;

        public NumericDefaultRepresentation(int valueColumn, int valueSize, int uomColumn, int decimalDigits)
            : base(valueColumn, valueSize)
        {
            _decimalDigits = decimalDigits;
            _uomColumn = uomColumn;
        }

        public int UomColumn
        {
            get { return _uomColumn; }
            // This is the only setter in either class, so the UomColumn can be moved after
            // construction while everything else stays fixed.
            set { _uomColumn = value; }
        }

        public int DecimalDigits
        {
            get { return _decimalDigits; }
        }
    }
}
