namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Base of the editor's presenters: each section says whether it has errors and reloads
    /// itself after the application changed.
    /// </summary>
    internal abstract class PresenterBase
    {
        public virtual bool HasErrors
        {
            get { return false; }
        }

        public virtual string Name
        {
            get { return string.Empty; }
        }

        public virtual void Reload()
        {
        }

        public virtual void UpdateAccountLevels()
        {
        }

        public virtual void CommitEdit()
        {
        }
    }
}
