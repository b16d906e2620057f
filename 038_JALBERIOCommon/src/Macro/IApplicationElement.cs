/*
 * Describes an element of an application: identity strings, read-only lists of inputs, outputs and
 * attributes as IApplicationItem, and a settable parent IContainerElement. Since IContainerElement
 * itself extends this interface, a container is also an element, so elements nest into a tree
 * whose upward link is the Container property.
 */
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Macro
{
    public interface IApplicationElement
    {
        string Name { get; }

        string UserName
        {
            get;
            set;
        }

        string Description
        {
            get;
            set;
        }

        string Key
        {
            get;
            set;
        }

        string SwID
        { get; }

        IReadOnlyList<IApplicationItem> Inputs
        {
            get;
        }

        IReadOnlyList<IApplicationItem> Outputs
        {
            get;
        }

        IReadOnlyList<IApplicationItem> Attributes
        {
            get;
        }

        IContainerElement Container
        {
            get;
            set;
        }
    }
}
