using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Utilities.Collections;

namespace JALBERIO.FX.Displays.Accounts
{
    /// <summary>
    /// A display user: name, password and password level; the compiler stores where it wrote it. Changing the level raises
    /// PasswordLevelChanged with the previous level id as the event item, which is what
    /// DisplayApplication.acc_PasswordLevelChanged reads.
    /// </summary>
    [Serializable]
    public class Account : IAccount, ICompile, IApplicationDependentItem
    {
        private string _name;
        private string _userName;
        private string _password;
        private ILevel _level;
        private DisplayApplication _appl;
        private Dictionary<eDBTableType, string> _offsets = new Dictionary<eDBTableType, string>();

        public event EventHandler<NotifyCollectionEventArgs> PasswordLevelChanged;

        internal Account(string name, string userName, string password, ILevel level, DisplayApplication appl)
        {
            _name = name;
            _userName = userName;
            _password = password;
            _level = level;
            _appl = appl;
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public string UserName
        {
            get { return _userName; }
            set { _userName = value; }
        }

        public string Password
        {
            get { return _password; }
            set { _password = value; }
        }

        public ILevel Level
        {
            get { return _level; }
            set
            {
                int oldLevel = _level != null ? _level.Id : 0;
                _level = value;
                if (PasswordLevelChanged != null && value != null && value.Id != oldLevel)
                {
                    PasswordLevelChanged(this, new NotifyCollectionEventArgs(oldLevel));
                }
            }
        }

        /// <summary>
        /// The copy keeps the level object and the application, but not the event handlers.
        /// </summary>
        public object Clone()
        {
            return new Account(_name, _userName, _password, _level, _appl);
        }

        /// <summary>
        /// The account follows its application when another application takes over its sets.
        /// </summary>
        public void SetApplication(IDisplayApplication app)
        {
            _appl = app as DisplayApplication;
        }

        /// <summary>
        /// The offset of the account record in a table the compiler wrote it to ("FFFF" before).
        /// </summary>
        public string GetOffset(eDBTableType type)
        {
            string offset;
            return _offsets.TryGetValue(type, out offset) ? offset : "FFFF";
        }

        public void SetOffset(eDBTableType type, string offset)
        {
            _offsets[type] = offset;
        }

        public override string ToString()
        {
            return _userName;
        }
    }
}
