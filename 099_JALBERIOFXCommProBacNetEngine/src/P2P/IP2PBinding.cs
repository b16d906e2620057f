/*
 * Describes one P2P link between a client object and a server object, with a priority, push or
 * pull direction, service-support flags, validity and diagnostics.
 */
namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
    public interface IP2PBinding
    {
        IP2PObjectInfo ClientObject { get; set; }
        IP2PObjectInfo ServerObject { get; set; }
        int Priority { get; set; }
        bool PushOnChange { get; }
        eP2PDirection P2PDirection { get; set; }
        bool COVSupported { get; }
        bool RPMSupported { get; set; }
        bool ArrayIndexSupported { get; }
        bool Equals(IP2PBinding bindingData);
        bool IsValid { get; set; }
        IDiagnosticInfo DiagnosticInfo { get; }

    }
}
