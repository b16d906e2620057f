/*
 * Removes the continuation link between one source and one target inside a container and logs each
 * removal to the supplied extraction info. If the continuation has a single slave, the whole
 * continuation is removed. Otherwise only the first slave that feeds the given target is removed,
 * and the source's other slaves stay in place. Nothing happens if the container, its continuation
 * list or the matching continuation is absent.
 */
using System.Collections.Generic;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    public class ContinuationRemover
    {
        #region Private Variables
        IContainerElement m_Container;
        ISource m_source;
        ITarget m_target;
        ElementExtractionInfo m_info;
        #endregion

        #region Constructors
        public ContinuationRemover( IContainerElement oContainer, ISource oSource, ITarget oTarget, ElementExtractionInfo oInfo )
        {
            m_Container = oContainer;
            m_source = oSource;
            m_target = oTarget;
            m_info = oInfo;
        }
        #endregion

        #region Public Members
        public void Remove( )
        {
            if ( m_Container != null && m_Container.Continuations != null )
            {
                IContinuation oContinuation = m_Container.Continuations.GetContinuation(m_source,m_target);
                if (oContinuation != null)
                {
                    // With exactly one slave, the whole continuation is removed from the container
                    // without checking that slave's targets.
                    if (oContinuation.Slaves.Count == 1)
                    {
                        m_Container.Continuations.Remove(oContinuation);
                        m_info.Messages.Add("Removed Continuation " + oContinuation.Name + " between: " + ApplicationDistiller.GetItemDescription(m_source as IApplicationItem) + " & " + ApplicationDistiller.GetItemDescription(m_target as IApplicationItem));
                    }
                    else
                    {
                        IContinuationSlave nfToBeRemoved = null;
                        // Targets are compared by reference, and the search stops at the first
                        // slave holding m_target. The inner break only leaves the target loop,
                        // which is why the outer check follows. If slaves A and B both feed the
                        // target, only A is removed.
                        foreach (IContinuationSlave slave in oContinuation.Slaves)
                        {
                            foreach (ITarget nf in slave.Targets)
                            {
                                if (nf == m_target)
                                {
                                    nfToBeRemoved = slave;
                                    break;
                                }
                            }
                            if (nfToBeRemoved != null)
                                break;
                        }
                        // If no slave feeds the target, nothing is removed and no message is
                        // added.
                        if (nfToBeRemoved != null)
                        {
                            oContinuation.RemoveContinuationSlave(nfToBeRemoved);
                            m_info.Messages.Add("Removed Continuation Slave " + oContinuation.Name + " between: " + ApplicationDistiller.GetItemDescription(m_source as IApplicationItem) + " & " + ApplicationDistiller.GetItemDescription(m_target as IApplicationItem));
                        }
                    }
                }
            }
        }
        #endregion
    }
}
