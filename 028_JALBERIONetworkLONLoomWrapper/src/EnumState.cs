/*
 * Holds a name and integer value pair as an IEnumState, both fixed at construction and readable
 * through its properties.
 */
namespace JALBERIO.Network.LON.LoomWrapper
{
    internal class EnumState : IEnumState
    {
        private int _value;
        private string _name;

        public EnumState(string name, int value)
        {
            _name = name;
            _value = value;
        }

        /// <summary>
        /// Yields the name rather than the number, so a displayed state shows its label.
        /// </summary>
        public override string ToString()
        {
            return _name;
        }

        #region IEnumState Members

        public string Name
        {
            get { return _name; }
        }

        public int Value
        {
            get { return _value; }
        }

        #endregion
    }
}
