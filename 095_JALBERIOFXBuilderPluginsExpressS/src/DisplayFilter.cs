/*
 * Rejects a device when the application uses a Locale or Remote display whose name is not among
 * the device's display templates of that kind. Only the displays of the first device application
 * are examined. An application without a display of a kind passes that kind, whatever templates
 * the device has.
 */
using System.Collections.Generic;
using JALBERIO.Common.Application;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Devices;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.Common.Macro;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FX.Common;
using JALBERIO.FX.Applications;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class DisplayFilter : AbstractDeviceFilter
    {
        #region IDeviceFilter Members
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            bool bRet = false;

            IDeviceApplication oFirstDevApp = oApplication.DeviceApplications[0];

            // With stopAtFirstError a failed Locale check skips the Remote one, so at most one
            // reason is recorded.
            if (stopAtFirstError)
            {
                bRet = _filterDisplay(oDevIOM, oDevIOM.FxDevice.LocaleDisplays, oFirstDevApp.Displays.Locale)
                    && _filterDisplay(oDevIOM, oDevIOM.FxDevice.RemoteDisplays, oFirstDevApp.Displays.Remote);
            }
            else
            {
                bool b1 = _filterDisplay(oDevIOM, oDevIOM.FxDevice.LocaleDisplays, oFirstDevApp.Displays.Locale);
                bool b2 = _filterDisplay(oDevIOM, oDevIOM.FxDevice.RemoteDisplays, oFirstDevApp.Displays.Remote);
                if (b1 && b2)
                {
                    bRet = true;
                }
                else
                {
                    bRet = false;
                }
            }


            return bRet;
        }

        private bool _filterDisplay(DeviceIOMCouple oDevIOM, IList<IDisplayTemplate> oDispTemplates, IDisplayApplication oBaseDisplayApp)
        {
            bool bValid = true;
            IDisplayApplication oDisApp = oBaseDisplayApp;
            //Graphic is null when the device DO NOT have a display
            if (oDisApp != null)
            {
                // Once a display is in use, a device with no templates of that kind fails.
                // Matching is by exact name equality.
                bValid = false;
                if (oDispTemplates != null)
                {
                    foreach (IDisplayTemplate app in oDispTemplates)
                    {
                        if (app.Name == oDisApp.Display.Name)
                        {
                            bValid = true;
                            break;
                        }
                    }
                }
            }

            if (!bValid)
            {
                // Reached only when the display is in use, so oDisApp is not null here.
                ExcludeDevice(oDevIOM, "Display Not Supported: " + oDisApp.DisplayName);
            }
            
            return bValid;
        }
        #endregion
    }
}
