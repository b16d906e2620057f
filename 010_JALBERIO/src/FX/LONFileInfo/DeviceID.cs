/*
 * Declares a class whose constructor receives the raw bytes of a file.
 */
using System;
using JALBERIO.Common;

namespace JALBERIO.FX.LONFileInfo
{
    public class DeviceID
    {
        public DeviceID(byte[] fileContent)
        {
            throw new System.Exception("TO BE DONE");
        }
    }
}
