using System;
using System.Collections.Generic;
using System.Collections;

using JALBERIO.Common.Drawing;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Objects
{
    /// <summary>
    /// The application's object list, indexed by key and cloneable.
    /// </summary>
    public interface IAppObjects : JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAppObject>, ICloneable
    {
        void Add(IAppObject obj);

        void Remove(IAppObject obj);

        void RemoveAt(int index);

        IAppObject this[string key]
        { get; }

        /// <summary>
        /// If we call a specified SwId to create a point that can't be created it returns an exception.
        /// For example: N2O Objects category(Logic.logic digital type) : O_BIB_ID, O_BOB_ID,...
        /// </summary>
        /// <param name="swId"></param>
        /// <returns></returns>
        INativeObject GetItem(string swId);

        /// <summary>
        /// Returns the objects in execution order, leaving the stored order as it is.
        /// </summary>
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAppObject> GetOrderdList();

        void Sort(IComparer<IAppObject> comparer);
    } 
}
