using JALBERIO.Common.Collections;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Displays.Interfaces.Points;

namespace JALBERIO.FX.Displays.Interfaces.Folders
{
    /// <summary>
    /// An IEnableCondition transmits information about how to compare an unic DP value with one or more values.
    /// </summary>
    public interface IEnableCondition
    {
        /// <summary>
        /// RelatedApplicationItem is compared against States to decide whether RelatedFolder is
        /// enabled.
        /// </summary>
        string Name { get; set; }

        IControlApplicationItem RelatedApplicationItem { get; set; }

        IFolder RelatedFolder { get; set; }

        GenericSet<IState> States { get; }

        /// <summary>
        /// Points the condition at another item, for instance after keys are remapped.
        /// </summary>
        void ReplaceLinkedItem(IApplicationItem item);
    }
}
