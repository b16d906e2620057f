/*
 * Contract for receiving progress updates as a message and a percentage.
 */
namespace JALBERIO.Utilities.Workflows
{
    public interface IWorkflowProgressHandler
    {
        void HandleEvent(string msg, int percent);
    }
}
