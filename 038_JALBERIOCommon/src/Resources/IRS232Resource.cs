/*
 * Adds serial-port parameters to a hardware resource.
 */
using JALBERIO.Common.Services;

namespace JALBERIO.Common.Resources
{
    public interface IRS232Resource : IHWResource
    {
        //RS232 specific propreties
        IParameter FlowControl { get; }
        IParameter StopBits { get; }
        IParameter DataBits { get; }
        IParameter Parity { get; }

        /// <summary>
        /// Declared alongside the inherited BoudRate, so an RS232 resource exposes both names.
        /// </summary>
        IParameter BaudRate { get; }

    }
}
