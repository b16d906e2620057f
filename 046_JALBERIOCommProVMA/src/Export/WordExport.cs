/*
 * Has the same constructor shape as the other exporters but produces no file. DoExport always
 * throws NotImplementedException, so a caller choosing this format gets an exception.
 */
using System;
using System.Collections.Generic;
using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA.Export
{
    internal class WordExport
    {
        private string _destinationPath = null;
        private List<IFxVMADeviceData> _deviceData = null;

        public WordExport(string destinationPath, List<IFxVMADeviceData> deviceData)
        {
            _destinationPath = destinationPath;
            _deviceData = deviceData;
        }

        internal void DoExport()
        {
            throw new NotImplementedException("JALBERIO.FX.WordComponent.dll is now unsupported!");
        }
    }
}
