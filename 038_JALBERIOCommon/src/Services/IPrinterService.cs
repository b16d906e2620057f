/*
 * A service that exposes printer port settings as parameters: columns, baud rate, flow control,
 * stop bits, parity, port number and data bits.
 */
namespace JALBERIO.Common.Services
{
    public interface IPrinterService : IService
    {
        IParameter NumberOfColums { get; }
        IParameter BaudRate { get; }
        IParameter FlowControl { get; }
        IParameter StopBits { get; }
        IParameter Parity { get; }
        IParameter PortNumber { get; }
        IParameter DataBit { get; }

    }
}
