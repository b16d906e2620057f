/*
 * An immutable password level of a display, an id with a name; ToString gives the name, so lists
 * show it.
 */
using System;
using JALBERIO.Common.Displays.Accounts;

namespace JALBERIO.FX.Displays.Accounts
{
    /// <summary>This class represents the concrete implementation of a 'ILevel'</summary>
    [Serializable]
    public class Level : ILevel
    {
        private int _id;
        private string _name;

        internal Level(int id, string name)
        {
            _id = id;
            _name = name;
        }

        /// <summary>
        /// The id is what application files store and what AccountsInfo.GetLevel matches on.
        /// </summary>
        public int Id
        {
            get { return _id; }
        }

        public string Name
        {
            get { return _name; }
        }

        public override string ToString()
        {
            return _name;
        }
    }
}
