using JALBERIO.Common.Displays;
using System;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This interface is exposed by the controls able to handle collections of <see cref="IAccount"/> and
    /// organize them in a tree.
    /// </summary>
    public interface IAccountsExplorer : ITreeExplorer<IDisplayApplication, AccountEventArgs>, IEditor ,System.ComponentModel.ISupportInitialize
    {
        #region Events

        /// <summary>
        /// Raised when an user command tries to execute a rename on an item.
        /// </summary>
        event System.EventHandler<AccountEventArgs> ItemRenamed;
        #endregion
    }
}
