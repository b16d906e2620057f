using System;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.Common.Units;
using JALBERIO.Common.UoM;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.Skin.Core.UI.Controls;

namespace JALBERIO.FXCommProN2.Skin
{
    public enum eSkinError
    {
        WrongSkinFile,
        SkinLoadFailed
    }

    public class InvalidSkinException : Exception
    {
        private eSkinError _errorType;

        public InvalidSkinException(eSkinError errorType, string message, Exception innerException)
            : base(message, innerException)
        {
            _errorType = errorType;
        }

        public eSkinError ErrorType
        {
            get { return _errorType; }
        }
    }

    /// <summary>
    /// Graphic commissioning of a device: a window running the skin (.skc) on the device's explored
    /// profile. The skin reads and writes the profile's points, and the device hands these requests
    /// to the client's queue; the skin's NoCache values are read again and shown every POLLING_INTERVAL.
    /// The window stays open until the user closes it or the plug-in is disposed.
    /// </summary>
    public class SkinPlugIn : IDisposable
    {
        private const int POLLING_INTERVAL = 1000;
        private Form _form;
        private SkinManager _skinManager;

        public SkinPlugIn(ref IFxDevice device, string skinFile, ResourceManager rsM, eMeasureSystem measureSystem)
        {
            _skinManager = new SkinManager();
            _skinManager.Dock = DockStyle.Fill;
            _skinManager.Unit = measureSystem == eMeasureSystem.SI ? MeasurementSystem.Primary : MeasurementSystem.Secondary;
            _skinManager.Provider = ((IN2Device)device).GetSkinDataProvider(measureSystem);
            _skinManager.SkinFile = skinFile;
            _skinManager.PollingInterval = POLLING_INTERVAL;

            _form = new Form();
            _form.Text = ((IN2Device)device).Name + " - " + Path.GetFileName(skinFile);
            _form.Width = 800;
            _form.Height = 600;
            _form.Controls.Add(_skinManager);
            try
            {
                _skinManager.Start();
            }
            catch (Exception ex)
            {
                _form.Dispose();
                _form = null;
                if (ex is FileNotFoundException || ex is FileLoadException || ex is BadImageFormatException || ex is InvalidCastException)
                    throw new InvalidSkinException(eSkinError.WrongSkinFile, ex.Message, ex);
                throw new InvalidSkinException(eSkinError.SkinLoadFailed, ex.Message, ex);
            }
            _form.FormClosed += new FormClosedEventHandler(_form_FormClosed);
            _form.Show();
        }

        private void _form_FormClosed(object sender, FormClosedEventArgs e)
        {
            _skinManager.Stop();
            _form = null;
        }

        public void Dispose()
        {
            if (_form != null)
                _form.Close();
        }
    }
}
