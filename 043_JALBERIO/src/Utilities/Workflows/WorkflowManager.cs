using System;
using System.Collections.Generic;

namespace JALBERIO.Utilities.Workflows
{
    /// <summary>
    /// Leads the user through the steps shown in a workflow container. Next commits the current
    /// step on the model and moves on, or finishes after the last step; Previous rolls back the
    /// step before and shows it again.
    /// </summary>
    public class WorkflowManager<T>
    {
        protected IWorkflowContainer<T> m_container;
        protected List<IStep<T>> m_steps;
        protected T m_currentModelState;
        protected int m_currentStep;

        public WorkflowManager(IWorkflowContainer<T> container, List<IStep<T>> steps, T model)
        {
            m_container = container;
            m_steps = steps;
            m_currentModelState = model;

            m_container.Next += new EventHandler<WorkflowEventsArgs<T>>(container_Next);
            m_container.Previous += new EventHandler<WorkflowEventsArgs<T>>(container_Previous);
            foreach (IStep<T> step in m_steps)
            {
                step.ActionCommitting += new EventHandler<ProgressEventsArgs>(step_ActionCommitting);
                step.ForceValidate += new EventHandler(step_ForceValidate);
            }
        }

        /// <summary>
        /// Shows the first step, then the container.
        /// </summary>
        public void StartWorkflow()
        {
            m_currentStep = 0;
            ShowCurrentStep();
            m_container.ShowWorkflow();
        }

        /// <summary>
        /// Called after the last step has been committed; the container closes when it returns
        /// true.
        /// </summary>
        protected virtual bool FinishWorkflow()
        {
            return true;
        }

        private void ShowCurrentStep()
        {
            IStep<T> step = m_steps[m_currentStep];
            step.LoadData(m_currentModelState);
            m_container.ShowStep(step);
            m_container.ShowHideBackButton(m_currentStep > 0);
            m_container.ShowHideFinishButton(m_currentStep == m_steps.Count - 1);
            m_container.EnableNext(step.IsNextEnabled);
            m_container.ShowWorkflowProgress(m_currentStep + 1, m_steps.Count);
        }

        private void container_Next(object sender, WorkflowEventsArgs<T> e)
        {
            // A step whose commit fails stays shown.
            if (!m_steps[m_currentStep].CommitAction(m_currentModelState))
                return;

            m_container.ShowActionProgress(false, 0);
            if (m_currentStep == m_steps.Count - 1)
            {
                if (FinishWorkflow())
                    m_container.Close();
            }
            else
            {
                m_container.HideStep();
                m_currentStep++;
                ShowCurrentStep();
            }
        }

        private void container_Previous(object sender, WorkflowEventsArgs<T> e)
        {
            if (m_currentStep == 0)
                return;

            m_container.HideStep();
            m_currentStep--;
            m_currentModelState = m_steps[m_currentStep].RollbackAction(m_currentModelState);
            ShowCurrentStep();
        }

        private void step_ActionCommitting(object sender, ProgressEventsArgs e)
        {
            m_container.ShowActionProgress(true, e.Percent);
        }

        private void step_ForceValidate(object sender, EventArgs e)
        {
            m_container.EnableNext(m_steps[m_currentStep].IsNextEnabled);
        }
    }
}
