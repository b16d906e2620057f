/*
 * Describes a plug-in kind: its short text, image paths per ImageType, version, and its active and
 * maximum instance counts.
 */
using System;

namespace JALBERIO.PlugIns
{
    public interface IPlugInInfo : IDisposable
    {
        string getShortDescription();
        string getImagePath(ImageType imageType);
        string version { get; }
        int nActiveInstances { get; }
        int nMaxActiveInstances { get; }
        void dump();
    }
}
