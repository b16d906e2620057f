/*
 * Lists an object's attributes and finds the first behavior attribute that marks the unit or the
 * type. RetrieveUnit and RetrieveType scan in list order, skip entries that are not
 * BehaviorAttribute, and return null when none matches; the loop casts each entry to Attribute, so
 * an entry of another type throws.
 */
using System;

using JALBERIO.FX.Objects;
using JALBERIO.Common.Items;


namespace JALBERIO.FX.Objects.Items
{
    [Serializable]
    public class Attributes : ObjectItemList<IAttribute>
    {   
        #region Public

        #region Methods
        public BehaviorAttribute RetrieveUnit()
        {
            foreach (Attribute a in this)
            {
                if (a is BehaviorAttribute)
                {
                    BehaviorAttribute behaviorAttribute = (BehaviorAttribute)a;
                    // Matching goes by the name "Units" alone, so if several entries share that
                    // name the first in the list wins.
                    if (behaviorAttribute.IsUnit)
                        return behaviorAttribute;
                }
            }

            return null;
        }
        public BehaviorAttribute RetrieveType()
        {
            foreach (Attribute a in this)
            {
                if (a is BehaviorAttribute)
                {
                    BehaviorAttribute behaviorAttribute = (BehaviorAttribute)a;
                    if (behaviorAttribute.IsType)
                        return behaviorAttribute;
                }
            }

            return null;
        }
        #endregion
        #endregion
    }
}
