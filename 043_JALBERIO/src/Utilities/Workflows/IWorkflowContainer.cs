/*
 * Contract for a view that hosts a typed step sequence: it raises Next and Previous, and receives
 * display commands.
 */
using System;

namespace JALBERIO.Utilities.Workflows
{
    public interface IWorkflowContainer<T>
    {
        event EventHandler<WorkflowEventsArgs<T>> Next;


        event EventHandler<WorkflowEventsArgs<T>> Previous;
        

        void HideStep();


        void ShowWorkflow();


        void ShowStep(IStep<T> data);


        void ShowHideBackButton(bool show);
        void ShowHideFinishButton(bool show);

        /// <summary>
        /// Gives position in the sequence as a step number and a total count.
        /// </summary>
        void ShowWorkflowProgress(int step, int totalSteps);

        void ShowActionProgress(bool visible, int percentage);


        void Close();


        void EnableNext(bool p);
    }
}
