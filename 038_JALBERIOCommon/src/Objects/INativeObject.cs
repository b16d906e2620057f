/*
 * An application object with a short FwID, a visibility flag and a VariableFwDimension besides
 * FwDimension.
 */
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Objects
{
    public interface INativeObject : IAppObject
    {
        short FwID
        { get; }

        bool IsVisible
        { get; }

        IFwDimension VariableFwDimension
        { get; }
    }
}
