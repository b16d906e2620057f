using System;

namespace JALBERIO.Utilities.Workflows
{
    /// <summary>
    /// One step of a workflow over the model T: it loads the model, commits its action on it or rolls it back.
    /// </summary>
    public interface IStep<T>
    {
        event EventHandler<ProgressEventsArgs> ActionCommitting;

        event EventHandler ForceValidate;

        bool IsNextEnabled { get; }

        string Title { get; }

        bool CommitAction(T receiver);

        void LoadData(T data);

        T RollbackAction(T receiver);
    }
}
