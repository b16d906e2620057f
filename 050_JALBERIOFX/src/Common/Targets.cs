using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Common
{
    [Serializable]
    class Targets : List<ITarget>, ITargets
    {
        /// <summary>
        /// Get the order index of this target.
        /// </summary>
        /// <param name="target"></param>
        /// <returns></returns>
        public int GetIndex(ITarget target)
        {
            ITarget lTarget;
            int i = 0;
            foreach (Object o in this)
            {
                lTarget = (ITarget)o;
                if (ReferenceEquals(lTarget, target))
                {
                    break;
                }
                i++;
            }
            return i;
        }
        /// <summary>
        /// Intersects the compatibility lists of all targets; a target with no list (null) accepts
        /// any type and is skipped. Null when no target has a list.
        /// </summary>
        public ITypeInfoList GetCalculatedCompatibilityList()
        {
            TypeInfoList ilst = null;
            if (this.Count > 0)
            {
                ilst = this[0].GetCalculatedCompatibilityList() as TypeInfoList;

                for (int i = 1; i < this.Count; i++)
                {
                    TypeInfoList ilst2 = this[i].GetCalculatedCompatibilityList() as TypeInfoList;
                    if (ilst2 != null)
                        ilst = (ilst == null) ? ilst2 : ilst.Intersection(ilst2) as TypeInfoList;
                }
            }
            return ilst;
        }
    }
}
