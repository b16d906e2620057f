/*
 * Rejects devices whose limits on permanent, volatile, structured and array points are below the
 * counts in the application's statistics. The statistics come from casting the application to
 * IContainerElement and its Statistics to IApplicationStatistics. The permanent and volatile
 * limits apply to every device. The struct and array limits are read only from devices that are
 * IMasterDevice; other devices pass those two checks.
 */
using System;
using JALBERIO.Common.Devices;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Items;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class ApplicationProfileFilter : AbstractDeviceFilter
    {

        #region IDeviceFilter Members

        /// <summary>
        /// Checks the device.
        /// </summary>
        /// <param name="oDevIOM">The device.</param>
        /// <param name="oApplication">The application.</param>
        /// <param name="stopAtFirstError">Whether to stop at the first error.</param>
        /// <returns>true if device is correct, false if not.</returns>
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            bool bRet = false;
            IApplicationStatistics appStats = ((IContainerElement)(oApplication)).Statistics as IApplicationStatistics;

            // With stopAtFirstError the && chain stops at the first failure, so later checks
            // neither run nor add reasons. ExecuteFiltering always takes this path.
            if (stopAtFirstError)
            {
                bRet = _filterPermanent(oDevIOM, appStats) &&
                        _filterVolatile(oDevIOM, appStats) &&
                        _filterStruct(oDevIOM, appStats) &&
                        _filterArray(oDevIOM, appStats);
            }
            else
            {
                bool b1, b2, b3, b4;

                // All four checks run even after one fails, so each exceeded limit is recorded as
                // its own exclusion.
                b1 = _filterPermanent(oDevIOM, appStats);
                b2 = _filterVolatile(oDevIOM, appStats);
                b3 = _filterStruct(oDevIOM, appStats);
                b4 = _filterArray(oDevIOM, appStats);

                if (b1 && b2 && b3&&b4)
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

        private bool _filterArray(DeviceIOMCouple oDevIOM, IApplicationStatistics info)
        {
            bool bValid = true;
            
            IMasterDevice oDev = oDevIOM.FxDevice as IMasterDevice;

            if (oDev != null)
            {
                // A count equal to the limit still passes. For example, 100 array points against a
                // limit of 100 is valid, while 101 is excluded as "Array point limit exceeded:
                // 101/100".
                bValid = info.NumberOfArrayPoints <= oDev.MaxNumArrayVariables;
            }

            if (!bValid)
            {
                ExcludeDevice(oDevIOM, "Array point limit exceeded:", info.NumberOfArrayPoints, oDev.MaxNumArrayVariables);
            }

            return bValid;
        }

        private bool _filterStruct(DeviceIOMCouple oDevIOM, IApplicationStatistics info)
        {
            bool bValid = true;

            // Same rule as the array check: devices that are not IMasterDevice skip it and stay
            // valid.
            IMasterDevice oDev = oDevIOM.FxDevice as IMasterDevice;

            if (oDev != null)
            {
                bValid = info.NumberOfStructuredPoints <= oDev.MaxNumStructVariables;
            }

            if (!bValid)
            {
                ExcludeDevice(oDevIOM, "Structured point limit exceeded:", info.NumberOfStructuredPoints, oDev.MaxNumStructVariables);
            }
            
            return bValid;
        }

        private bool _filterVolatile(DeviceIOMCouple oDevIOM, IApplicationStatistics info)
        {
            // The limit is cast to int only for the message; the comparison uses the limit as
            // read.
            bool bValid = info.NumberOfVolatilePoints <= oDevIOM.FxDevice.MaxNumVolatilePoints;
            if (!bValid)
            {
                ExcludeDevice(oDevIOM, "Volatile point limit exceeded:", info.NumberOfVolatilePoints, (int)oDevIOM.FxDevice.MaxNumVolatilePoints);
            }
            return bValid;
        }

        private bool _filterPermanent(DeviceIOMCouple oDevIOM, IApplicationStatistics info)
        {
            bool bValid = info.NumberOfPermanentPoints <= oDevIOM.FxDevice.MaxNumPermanentPoints;
            if (!bValid)
            {
                ExcludeDevice(oDevIOM, "Permanent point limit exceeded:", info.NumberOfPermanentPoints, (int)oDevIOM.FxDevice.MaxNumPermanentPoints);
            }
            return bValid;
        }



        #endregion
    }
}
