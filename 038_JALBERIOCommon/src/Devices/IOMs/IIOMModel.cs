/*
 * Describes an IOM hardware model: its model, firmware and application identity strings, the
 * channels and object templates it supports, and how many physical channels, universal inputs,
 * digital inputs, analog outputs and digital outputs it has. Validate takes the required counts of
 * analog inputs, digital inputs, analog outputs and digital outputs. GetIOMEquivalentObject takes
 * a software id and returns an IIOMObjectTemplate.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Devices.IOMs
{
    public interface IIOMModel
    {
        string Model { get; }

        string FwVersion { get; }

        string ApplicationID { get; }

        IReadOnlyList<IChannel> SupportedChannels { get; }

        IReadOnlyList<IIOMObjectTemplate> SupportedObjects { get; }

        int NumberOfPhisicalChannels { get; }

        int NumberOfUniversalInputs { get; }

        int NumberOfDigitalInput { get; }

        int NumberOfAnalogOutput { get; }

        int NumberOfDigitalOutput { get; }

        bool Validate(int requiredAI, int requiredDI, int requiredAO, int requiredDO);

        IIOMObjectTemplate GetIOMEquivalentObject(string swId);
    }
}
