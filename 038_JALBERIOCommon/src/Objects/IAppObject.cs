/*
 * An application object: IBaseObject identity plus type, category, settable execution order and
 * weight, SwID, read-only inputs, outputs and attributes, its macro container and an IFwDimension.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Drawing;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Objects
{
    public interface IAppObject : IBaseObject
    {
        eAppObjectType AppObjectType
        { get; }

        string Category
        { get; }

        /// <summary>
        /// ExecOrder is a short, so values above 32767 cannot be stored.
        /// </summary>
        short ExecOrder
        { get; set; }

        int ExecOrderWeight
        { get; set; }

        string SwID
        { get; }

        IReadOnlyList<IInput> Inputs
        { get; }

        IReadOnlyList<IOutput> Outputs
        { get; }

        IReadOnlyList<IAttribute> Attributes
        { get; }

        IMacroObject MacroContainer
        { get; }

        IFwDimension FwDimension
        { get;}

        void ResetUnitDependentItems (JALBERIO.Common.Types.IType oType);
    }
}
