/*
 * Runs the configure step of a workflow. Committing distills the context's application template
 * into messages, pushes them onto the context and refreshes its hardware objects. Rolling back
 * restores the original application and pops the same messages.
 */
using System.Windows.Forms;

using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;

using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.StepControllers
{
    using JALBERIO.Utilities.Workflows;
    internal class ConfigureStepController : StepController
    {
        /// <summary>
        /// Holds the messages from the last commit. Only DoCommit assigns it, so rollback pops
        /// exactly what the matching commit pushed.
        /// </summary>
        private DistillingMessages m_Messages;
        #region //Constructors

        public ConfigureStepController(ExpressContext oContext, IWorkflowProgressHandler progressHandler)
            : base(oContext, progressHandler)
        {
        }

        #endregion

        #region //Implementations

        protected override bool DoRollBack(CfmEventArgs e)
        {
            bool retVal = false;

            m_Context.RestoreOriginalApplication();
            // Pops the messages remembered from DoCommit, reversing the push made there.
            m_Context.PopMessages(m_Messages);
            retVal = true;

            return retVal;

        }

        protected override bool DoCommit(CfmEventArgs e)
        {
            bool retVal = false;

            JALBERIO.Common.Application.IApplicationTemplate applicationTemplate = m_Context.ApplicationTemplate;
            ApplicationDistiller distiller = new ApplicationDistiller(base.m_Context, base.m_ProgressHandler);
            // The distiller receives the shared context and progress handler, so its work reports
            // through the same workflow.
            m_Messages = distiller.Distill(applicationTemplate);
            m_Context.PushMessages(m_Messages);
            m_Context.RefreshHwObjects();
            retVal = true;

            return retVal;
        }
        #endregion
    }
}
