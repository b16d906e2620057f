/*
 * Base for workflow steps that can be committed or rolled back against a shared ExpressContext.
 * Commit and RollBack call the subclass hooks and make every failure reach the caller as a
 * CfmException. Existing CfmExceptions are rethrown, and any other exception is wrapped with its
 * message and kept as the inner exception.
 */
using JALBERIO.Utilities.Workflows;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.StepControllers
{
    internal abstract class StepController
    {
        protected ExpressContext m_Context;
        protected IWorkflowProgressHandler m_ProgressHandler;
        
        public StepController( ExpressContext oContext, IWorkflowProgressHandler progressHandler )
        {
            m_Context = oContext;
            m_ProgressHandler = progressHandler;
        }

        /// <summary>
        /// Lets the progress handler be swapped after construction, for example when the step is
        /// run by a different workflow.
        /// </summary>
        public void SetProgressHandler(IWorkflowProgressHandler progressHandler)
        {
            m_ProgressHandler = progressHandler;
        }

        internal bool RollBack( CfmEventArgs e )
        {
            bool bStatus = false;

            try
            {
                bStatus = DoRollBack( e );
            }
            catch( CfmException oException )
            {
                throw oException;
            }
            catch( System.Exception oNewException )
            {
				throw new CfmException(oNewException.Message, oNewException, false);
			}

			return bStatus;
		}

		internal bool Commit( CfmEventArgs e )
		{
			bool bStatus = false;

			try
			{
				bStatus = DoCommit( e );
			}
			catch( CfmException oException )
			{
				throw oException;
			}
			catch( System.Exception oNewException )
			{
				throw new CfmException( oNewException.Message, oNewException, false );
			}

			return bStatus;
		}

		protected abstract bool DoRollBack( CfmEventArgs e );

		protected abstract bool DoCommit( CfmEventArgs e );
	}
}
