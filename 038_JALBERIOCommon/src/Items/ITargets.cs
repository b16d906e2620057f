using System.Collections.Generic;

using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Collection of targets
    /// </summary>
    public interface ITargets:IList<ITarget>
    {
        /// <summary>
        /// Returns the index of the passed target, not to be confused
        /// with the IndexOf method that returns a positional index.
        /// In fact a target could be present in the targets collection
        /// even if the index has not been set.
        /// </summary>
        /// <param name="target"></param>
        /// <returns></returns>
        int GetIndex(ITarget target);

        /// <summary>
        /// Return a compatibility list of all compatible types for its targets.
        /// Then, return an intersaction of the targets compatible list
        /// </summary>
        /// <returns></returns>
        ITypeInfoList GetCalculatedCompatibilityList();
    }
}
