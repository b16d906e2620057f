using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Interfaces.Pages
{
    /// <summary>
    /// Represents a type for an IPage.\n
    /// Defines one of the possible page type like user, enabling conditions etc.\n
    /// Defines entry state values for this type of page.
    /// </summary>
    public interface IPageType
    {
        /// <summary>
        /// Id ties the type to PageTypeEnum; a page of a type that cannot be removed is mandatory.
        /// </summary>
        PageTypeEnum Id { get; }

        /// <summary>
        /// Gets the name of the page type.
        /// </summary>
        /// <value>The name of the type.</value>
        string Name { get; }

        int DefaultIconId { get; }

        /// <summary>
        /// Gets the default entry state.
        /// </summary>
        /// <value>The default entry state.</value>
        IState DefaultEntryState { get; }

        /// <summary>
        /// Gets a value indicating whether this instance can be removed.\n
        /// If it's false, the corresponding page will be mandatory in display app.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance can be removed; otherwise, <c>false</c>.
        /// </value>
        bool CanBeRemoved { get; }

        /// <summary>
        /// Association names label the button or led link when it is allowed.
        /// </summary>
        bool CanBeLinkedToButton { get; }

        string ButtonAssociationName { get; }

        bool CanBeLinkedToLed { get; }

        string LedAssociationName { get; }
    }
}
