/*
 * One binding of a gateway attribute: a fixed binding type and owning attribute, plus a settable
 * IO mode, N2 command, value, reference, selection and supported N2 commands.
 */
using JALBERIO.Common.Types;
using System.Collections.Generic;

namespace JALBERIO.Common.Devices.Gateway
{
    public interface IGatewayDevAttribBinding
    {
        eBindingType BindingType { get; }
        IN2InOutMode IOMode { get; set; }
        bool Selected { get; set;}
        IN2ProtocolCommand N2Cmd { get; set;}
        IValue Value { get; set; }
        IGatewayDevAttribute GwAttribute { get; }
        string Reference { get; set; }
        IList<IN2ProtocolCommand> SupportedN2Commands { get; set; }
    }
}
