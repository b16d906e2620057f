/*
 * Decides whether a device/IOM pairing can host the application by running three checks against
 * the statistics of the first device application: the projected object count against the pair's
 * limit, each distinct object's software id against the pair's supported objects, and the
 * room-sensor count against its limit. Each failing check reports itself through ExcludeDevice
 * with its own message. In stop-at-first-error mode the checks short-circuit, so later ones never
 * run; otherwise all three run, so every failure is recorded.
 */
using System;

using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;

using JALBERIO.Common.Macro;
using JALBERIO.Utilities;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.Common.Types;


namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
	/// <summary>
	/// Check objects configuration.
	/// </summary>
	public class ObjectConfigurationFilter : AbstractDeviceFilter
	{
        /// <summary>
        /// Ctor
        /// </summary>
        public ObjectConfigurationFilter()
        {
        }
        /// <summary>
        /// Overwritable CheckDevice method.
        /// </summary>
        /// <param name="oDevIOM">target device iom</param>
        /// <param name="oApplication">current target application</param>
        /// <param name="stopAtFirstError">last filter call stops device checking</param>
        /// <returns>true if NO exception found checking the device</returns>
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            bool bRet = false;
            // Only the first device application's statistics are counted; any further device
            // applications are not looked at here.
            IDeviceApplication oDevApp = oApplication.DeviceApplications[0];
            IContainerElementStatistics info = (oDevApp as IContainerElement).Statistics;
            if (stopAtFirstError)
            {
                // The && chain short-circuits: a failing object-count check skips the other two,
                // so only the first failure's exclusion message is recorded.
                bRet = _filterNumberOfObjects(oDevIOM, info) && _filterSupportedObjects(oDevIOM, info, stopAtFirstError) && _filterRoomSensorInstances(oDevIOM, info);
            }
            else
            {
                // All three checks run unconditionally so each one can report its own failure; the
                // combination below is true only when all three are true.
                bool bNumberObjects = _filterNumberOfObjects(oDevIOM, info);
                bool bSuppObjects = _filterSupportedObjects(oDevIOM, info, stopAtFirstError);
                bool bRoomSensors = _filterRoomSensorInstances(oDevIOM, info);
                bRet = (bNumberObjects == false || bSuppObjects == false) ? false : bRoomSensors;
            }
            return bRet;
        }

        /// <summary>
        /// Check the number of objects: the application plus the added IOM objects 
        /// MUST be <= MaxNumber
        /// </summary>
		private bool _filterNumberOfObjects(DeviceIOMCouple oDevIOM, IContainerElementStatistics info)
		{
            // Example: 100 objects, 5 removed and 12 IOM objects added gives 107, which is then
            // compared with MaxNumObjects; a count equal to the limit passes.
            int iNumOfObjects = info.NumberOfObjects - oDevIOM.NumberOfRemovedObjects + oDevIOM.NumberOfAddedIOMObjects;
            bool bVal = (oDevIOM.MaxNumObjects >= iNumOfObjects);
            if (!bVal)
            {
                ExcludeDevice(oDevIOM, "Object limit exceeded:", iNumOfObjects, oDevIOM.MaxNumObjects); 
            }
			return bVal;
		}

        /// <summary>
        /// Check Supported objects
        /// </summary>
        /// <param name="stopAtFirstError">Check to stop at the first exception</param>
        private bool _filterSupportedObjects(DeviceIOMCouple oDevIOM, IContainerElementStatistics info, bool stopAtFirstError)
		{
            bool bRet = true;
            string sExceptionMsg = "";
            foreach (IAppObjectInfo oInfo in info.DistinctObjects)
            {
                // The software id is upper-cased before the lookup.
                if (!oDevIOM.SupportsObject(oInfo.SwId.ToUpper()))
                {
                    bRet = false;
                    // In stop mode the first unsupported object excludes the device with a
                    // single-object message; otherwise names are collected one per line and one
                    // combined exclusion is issued after the loop.
                    if (stopAtFirstError)
                    {
                        ExcludeDevice(oDevIOM, "Object not supported: " + oInfo.Name);
                        return false;
                    }
                    sExceptionMsg += "  - " + oInfo.Name + "\n";
                }
            }
            if (!bRet)
            {
                sExceptionMsg = "Objects not supported:\n " + sExceptionMsg;
                ExcludeDevice(oDevIOM, sExceptionMsg);
            }
			return bRet;
		}

		private bool _filterRoomSensorInstances(DeviceIOMCouple oDevIOM, IContainerElementStatistics info)
		{
            bool bRet = true;
            string sExceptionMsg = "";
            // A limit of zero or less disables this check, as does having no room sensors; for
            // example, a limit of 4 with 5 sensors fails, while a limit of 0 with 10 sensors
            // passes.
            if (oDevIOM.MaxRoomSensorInstances > 0 && info.NumberOfRoomSensors > 0)
            {
                if (info.NumberOfRoomSensors > oDevIOM.MaxRoomSensorInstances)
                {
                    bRet = false;
                    sExceptionMsg = "Room Sensor Object limit exceeded ";
                }
            }

            if (!bRet)
            {
                ExcludeDevice(oDevIOM, sExceptionMsg, info.NumberOfRoomSensors, oDevIOM.MaxRoomSensorInstances);
            }
            return bRet;
		}

    }
}
