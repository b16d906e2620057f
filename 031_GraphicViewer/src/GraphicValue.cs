/*
 * Pairs a double value with a flag that marks it as invalid.
 */
namespace GraphicViewer
{
    internal struct GraphicValue
    {
        public double Value;
        public bool IsInvalid;

        public GraphicValue(double value, bool invalid)
        {
            this.Value = value;
            this.IsInvalid = invalid;
        }
    }
}
