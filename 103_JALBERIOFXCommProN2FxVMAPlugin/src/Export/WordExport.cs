/*
 * Takes the same constructor inputs as the text exporter (destination folder, device list and
 * resource manager) but writes nothing, because its export call only raises an exception.
 */
using System;
using System.Collections.Generic;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.FxVMAPlugin.Export
{
    public class WordExport
    {
        #region Private Variables

        private string _destinationPath;
        private List<IFxVMADeviceData> _deviceData;
        private ResourceManager _rsm;

        #endregion

        #region WordExport Constructors

        public WordExport(string destinationPath, List<IFxVMADeviceData> deviceData, ResourceManager rsm)
        {
            this._destinationPath = destinationPath;
            this._deviceData = deviceData;
            this._rsm = rsm;
        }

        #endregion

        #region IFxVMAExport Members

        /// <summary>
        /// Any caller that picks this exporter gets a NotImplementedException, and no file is
        /// created in the destination path.
        /// </summary>
        public void DoExport()
        {
            throw new NotImplementedException("JALBERIO.FX.WordComponent.dll is now unsupported!");
        }

        #endregion
    }
}
