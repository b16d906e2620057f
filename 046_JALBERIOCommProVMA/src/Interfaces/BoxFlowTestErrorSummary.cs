/*
 * Holds a box flow test's one-byte error summary, with each set bit one error flag. RawValue()
 * reads the byte, RawValue(byte) replaces it, and the default constructor starts at 0.
 */
namespace JALBERIO.CommPro.VMA.Interfaces
{
    public class BoxFlowTestErrorSummary
    {
        private byte _value;

        public BoxFlowTestErrorSummary()
        {
            _value = 0;
        }

        public BoxFlowTestErrorSummary(byte v)
        {
            _value = v;
        }

        public byte RawValue()
        {
            return _value;
        }

        public void RawValue(byte v)
        {
            _value = v;
        }

        public override string ToString()
        {
            return _value.ToString();
        }

    }
}
