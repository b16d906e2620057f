/*
 * Keeps a drawing's continuations in a list and finds them by master source, by name, by target,
 * or by source and target together. The single-result lookups scan in list order and return the
 * first match, or null when none matches.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Drawing;

namespace JALBERIO.FX.Common.Drawing
{
    [Serializable]
    public class Continuations : List<IContinuation>, IContinuations
    {
        /// <summary>
        /// The == operator on these interface types compares references. FindAll returns a new
        /// list, so later changes to this collection do not alter the result.
        /// </summary>
        public IEnumerable<IContinuation> GetContinuations(JALBERIO.Common.Items.ISource source)
        {
            return FindAll(delegate(IContinuation cnt)
                {
                    return cnt.Master.Source == source;
                });
        }

        public IContinuation GetContinuation(string sName)
        {
            foreach (IContinuation cnt in this)
            {
                if (cnt.Name == sName) return cnt;
            }
            return null;
        }

        /// <summary>
        /// Continuations whose Slaves is null are skipped; the first continuation with any slave
        /// whose Targets contains the target is returned.
        /// </summary>
        public IContinuation GetContinuation(JALBERIO.Common.Items.ITarget target)
        {
            foreach (IContinuation cnt in this)
            {
                if (cnt.Slaves != null)
                {
                    foreach (IContinuationSlave slave in cnt.Slaves)
                    {
                        if (slave.Targets.Contains(target)) return cnt;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Both conditions must hold: the master's source must be the very same object as src, and
        /// one of its slaves must hold the target.
        /// </summary>
        public IContinuation GetContinuation(JALBERIO.Common.Items.ISource src, JALBERIO.Common.Items.ITarget target)
        {
            foreach (IContinuation cnt in this)
            {
                if (object.ReferenceEquals(cnt.Master.Source, src))
                {
                    if (cnt.Slaves != null)
                    {
                        foreach (IContinuationSlave slave in cnt.Slaves)
                        {
                            if (slave.Targets.Contains(target))
                                return cnt;
                        }
                    }
                }
            }
            return null;
        }
    }
}
