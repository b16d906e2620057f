/*
 * A named condition that links a control application item to a folder and holds the set of states
 * involved. ReplaceLinkedItem takes another application item to link to. The condition can be
 * cloned.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Folders
{
    public interface IEnableCondition : ICloneable
    {
        string Name
        {
            get;
            set;
        }

        IControlApplicationItem RelatedApplicationItem
        {
            get;
            set;
        }

        IFolder RelatedFolder
        {
            get;
            set;
        }

        ObservableSet<IState> States
        {
            get;
        }

        void ReplaceLinkedItem(IApplicationItem item);
    }
}
