using JALBERIO.Common.Utilities;
using JALBERIO.Common.Displays.Accounts;
using System;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Argumentos para un evento con relación a un PasswordLevel.
    /// </summary>
    public class PasswordLevelEventArgs : EventArgs
    {
        /// <summary>
        /// Constructor por defecto del evento de argumentos.
        /// </summary>
        public PasswordLevelEventArgs() : base()
        {
        }
    }
}
