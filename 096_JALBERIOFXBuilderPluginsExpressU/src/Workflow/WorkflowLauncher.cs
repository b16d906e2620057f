/*
 * Runs the express wizard over one application template and records what it produced.
 * LaunchWorkflow sets up the shared ExpressContext with a new form and output path, loads the
 * template, and hands five steps to a presenter that drives the form. A Completed result is built
 * from the template header only when the form reports Finished. Before any launch, GetResult gives
 * a cancel result.
 */
using System.Collections.Generic;
using System.IO;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.Utilities.Workflows;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.Workflow
{
    /// <summary>
    /// Loads the template into the express context and runs the wizard steps over it.
    /// </summary>
    public class WorkflowLauncher
    {
        /// <summary>
        /// Null until LaunchWorkflow runs; GetResult relies on that.
        /// </summary>
        private ExpressContext m_Context;

        public void LaunchWorkflow(string templateFilePath, string skinFile, string UoMSystem, string outputPath, string apdToSync)
        {
            WorkflowForm form = new WorkflowForm();
            m_Context = ExpressContext.GetInstance();
            m_Context.Initialize(form, outputPath);
            m_Context.LoadApplicationTemplate(templateFilePath, UoMSystem, apdToSync);

            List<IStep<ExpressContext>> steps = new List<IStep<ExpressContext>>();
            steps.Add(new ConfigureStep());
            steps.Add(new InterfaceStep());
            steps.Add(new TargetDeviceStep());
            steps.Add(new HwIOStep());
            steps.Add(new GenerateApplicationStep());

            ExpressWorkflowPresenter presenter = new ExpressWorkflowPresenter(form, steps, m_Context);
            presenter.StartWorkflow();

            if (form.Finished)
            {
                JALBERIO.Common.Application.IApplicationHeader header = m_Context.ApplicationTemplate.Header;
                // The name is the candidate file name without folder or extension, e.g.
                // "C:\out\Plant.apd" gives "Plant".
                m_Context.WorkflowResult = new ExpressWorkflowResult(eOperationStatus.Completed,
                    Path.GetFileNameWithoutExtension(m_Context.CandidateFileName), header.Author, header.Description,
                    m_Context.CandidateFileName);
            }
            // The form is disposed only after its Finished flag has been read.
            form.Dispose();
        }

        public IWorkflowResult GetResult()
        {
            return m_Context == null ? new CancelWorkflowResult() : m_Context.WorkflowResult;
        }
    }
}
