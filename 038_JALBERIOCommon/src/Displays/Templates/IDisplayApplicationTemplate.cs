/*
 * Describes a named display application template with a description, a source file and a support
 * check per device name.
 */
using System;

using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Displays.Templates
{
    public interface IDisplayApplicationTemplate
    {
        String Name { get; }

        String Description { get; }

        String SourceFile { get; }

        bool SupportsDevice(string deviceName);
    }
}
