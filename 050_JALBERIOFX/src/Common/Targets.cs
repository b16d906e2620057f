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
        /// Intersects the compatibility lists of all targets. Null when there are no targets; a
        /// list that is not a TypeInfoList makes the result null or throws.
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
                    ilst = ilst.Intersection(ilst2) as TypeInfoList;
                }
            }
            return ilst;
        }
    }
}
