/*
 * Exposes VariableFwDimension alongside an UpdateFwDimension method.
 */
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Objects
{
    public interface IMemoryVariableObject
    {
        void UpdateFwDimension();

        IFwDimension VariableFwDimension
        { get; }
    }
}
