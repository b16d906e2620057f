/*
 * A workflow step controller with no work of its own. Commit and rollback both return true without
 * touching the context.
 */
using JALBERIO.FXBuilder.Plugins;
using System.Windows.Forms;
using JALBERIO.Common.Items;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.StepControllers
{
    using JALBERIO.Utilities.Workflows;
    internal class GenerateApplicationController : StepController
    {
        #region //Constructors
        public GenerateApplicationController(ExpressContext oContext, IWorkflowProgressHandler progressHandler)
            : base(oContext, progressHandler)
        {
        }
        #endregion

        #region //Implementations

        protected override bool DoRollBack(CfmEventArgs e)
        {
            // DoCommit changes nothing, so there is nothing to undo here.
            return true;
               
        }

        protected override bool DoCommit(CfmEventArgs e)
        {
            return true;
        }
        #endregion
    }
}
