/*
 * An enumeration type that holds its states and creates values from a numeric ID, a state or a
 * state name.
 */
using JALBERIO.Utilities.Generics;

namespace JALBERIO.Common.Types
{
    public interface IEnumType : IType
    {
        #region Properties
        IStates States { get; }

        #endregion

        #region Methods
        IEnumValue CreateValue(int id);
        IEnumValue CreateValue(IState state);
        IEnumValue CreateValue(string stateName);
        #endregion
    }
}
