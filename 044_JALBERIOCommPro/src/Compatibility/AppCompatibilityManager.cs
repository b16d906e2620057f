/*
 * Singleton entry point that decides whether an application image can run on a device. Family id,
 * customer id and firmware version are read from an application file into AppParams, and the
 * device side arrives as DeviceParams. CheckApplicationCompatibility compares them in a fixed
 * order: family, then customer, then firmware. Only the firmware step consults the
 * AppCompatibilityDB owned by the singleton, so OpenDatabase must have succeeded before that step
 * can run. Setting DatabasePath closes the database again.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;


namespace JALBERIO.CommPro.Compatibility
{
    /* ************************************************************************ */
    class AppCompatibilityManager : IAppCompatibilityManager
    {
        /// <summary>
        /// Shared base for both sides of a check: the family and customer ids, both 0 when the
        /// parameterless constructor is used.
        /// </summary>
        internal class CompatibilityParams : ICompatibilityParams
        {
            protected ushort   _familyID    = 0;
            protected ushort   _customerID  = 0;

            /* ************************************************************************ */
            public CompatibilityParams()
            {
            }

            /* ************************************************************************ */
            public CompatibilityParams(ushort familyID, ushort customerID)
            {
                _familyID = familyID;
                _customerID = customerID;
            }

            /* ************************************************************************ */
            public ushort FamilyID { get { return _familyID; } set { _familyID = value; } }
            public ushort CustomerID { get { return _customerID; } set { _customerID = value; } }
        }


        /// <summary>
        /// Application-side parameters; FwVersion is the version id looked up in the database.
        /// </summary>
        internal class AppParams : CompatibilityParams, IAppCompatibilityParams
        {
            string _fwVersion = string.Empty;

            /* ************************************************************************ */
            public AppParams()
            {
            }

            /* ************************************************************************ */
            public AppParams(ushort familyID, ushort customerID, string fwVersion)
                : base(familyID, customerID)
            {
                _fwVersion = fwVersion;
            }

            /* ************************************************************************ */
            public string FwVersion { get { return _fwVersion; } set { _fwVersion = value; } }
        }


        /// <summary>
        /// Device-side parameters; FwRevision is compared against the revision list from the
        /// database.
        /// </summary>
        internal class DeviceParams : CompatibilityParams, IDeviceCompatibilityParams
        {
            string  _fwRevision = string.Empty;

            /* ************************************************************************ */
            public DeviceParams()
            {
            }

            /* ************************************************************************ */
            public DeviceParams(ushort familyID, ushort customerID, string fwRevision)
                : base(familyID, customerID)
            {
                _fwRevision = fwRevision;
            }

            /* ************************************************************************ */
            public string FwRevision { get { return _fwRevision; } set { _fwRevision = value; } }
        }


        #region Private Variables

        /* ************************************************************************ */
        private const string                        _className   = "CompatibilityManager";
        /// <summary>
        /// Created eagerly when the type is first used. Together with the protected constructor,
        /// this makes every caller share one database.
        /// </summary>
        private static AppCompatibilityManager     _instance    = new AppCompatibilityManager();
        private AppCompatibilityDB                _appDb;

        #endregion

        #region Public Properties

        /* ************************************************************************ */
        public static AppCompatibilityManager Instance { get { return _instance; } }


        /* ************************************************************************ */
        public bool IsDatabaseOpen { get { return _appDb.IsOpen; } }
        public string DatabasePath
        {
            get { return _appDb.FilePath; }
            set
            {
                // The old data is dropped before the path changes, so the database stays closed
                // until OpenDatabase is called.
                _appDb.CloseDB();
                _appDb.FilePath = value;
            }
        }

        #endregion


        #region Public Methods
        /* ************************************************************************ */
        public void OpenDatabase(string filePath)
        {
            _appDb.FilePath = filePath;
            OpenDatabase();
        }

        /* ************************************************************************ */
        public void OpenDatabase()
        {
            try
            {
                _appDb.OpenDB();
            }
            catch (System.Exception ex)
            {
                // Only the inner message is kept, prefixed with the class name; the original
                // exception is not attached.
                throw new System.Exception(string.Format("{0}: OpenAppDatabase Failed with Error: {1}", _className, ex.Message));
            }
        }

        /* ************************************************************************ */
        public IAppCompatibilityParams CreateAppParams(string appFilePath)
        {
            AppParams appParams = null;
            ushort   familyID = 0;
            ushort   customerID = 0;
            string   fwVersion = String.Empty;
            // Returns null when the helper reports false or throws; every exception is swallowed
            // here.
            try
            {
                // read file and get FamilyID, CustomerID and FwVersion
                bool bResult = AppCompatibilityHelper.GetApplicationFWFamilyCustomer(appFilePath, ref fwVersion, ref familyID, ref customerID);
                if (bResult == true)
                    appParams = new AppParams(familyID, customerID, fwVersion);
            }
            catch (System.Exception)
            {
            }

            return appParams;

        }

		 /* ************************************************************************ */
        public IAppCompatibilityParams CreateAppParams()
        {
            // Default parameters with zero ids and an empty version, for callers that fill the
            // properties themselves.
            return new AppParams();
        }

		 /* ************************************************************************ */
        public IDeviceCompatibilityParams CreateDeviceParams()
        {
            return new DeviceParams();
        }

        /* ************************************************************************ */
        public AppCompatibleState CheckApplicationCompatibility(string appFilePath, IDeviceCompatibilityParams devParams)
        {
            IAppCompatibilityParams appParams = CreateAppParams(appFilePath);
            // An unreadable application file is reported as ApplicationError rather than as an
            // exception.
            if (appParams == null)
                return AppCompatibleState.ApplicationError;

            try
            {
                return CheckApplicationCompatibility(appParams, devParams);
            }
            catch (System.Exception ex)
            {
                throw ex;
            }
        }

        /* ************************************************************************ */
        public AppCompatibleState CheckApplicationCompatibility(IAppCompatibilityParams appParams, IDeviceCompatibilityParams devParams)
        {
            bool compatible = false;

            // The family and customer checks run before the open check, so mismatches are reported
            // even with no database loaded.
            compatible = CheckFamilyIDCompatibility(devParams.FamilyID, appParams.FamilyID);
            if (compatible == false)
                return AppCompatibleState.DeviceMismatch;

            compatible = CheckCustomerIDCompatibility(devParams.CustomerID, appParams.CustomerID);
            if (compatible == false)
                return AppCompatibleState.CustomerMismatch;

            // Reached only when family and customer already match; a closed database is an error
            // at this point, not a result.
            if (_appDb.IsOpen == false)
            {
                throw new Exception("Application Compatibility Database Not Open.");
            }

            AppCompatibleState appCompatibleState = AppCompatibleState.FirmwareNotCompatible;

            // Four-digit uppercase hex to match the FamilyId attribute, e.g. 26 becomes "001A".
            // The database side compares case-insensitively.
            string familyIdStr = string.Format("{0:X4}", appParams.FamilyID);
            List<string> fwList = _appDb.GetFirmwareRevisions(familyIdStr, appParams.FwVersion);
            if (fwList == null || fwList.Count == 0)
                return appCompatibleState;

            // Sorted by the default string comparer, so ordering follows string comparison rather
            // than numeric value.
            fwList.Sort();

            string devFw = devParams.FwRevision.ToString();
            // Scans from the largest revision down and stops at the first one the device revision
            // is not below. The result is Compatible exactly when devFw is at least the smallest
            // listed revision. Example: list "1.02","1.05" with device "1.03" fails on "1.05",
            // then passes on "1.02". Device "1.01" passes neither and stays FirmwareNotCompatible.
            for (int i = fwList.Count-1; i>= 0; --i)
            {
                if (string.Compare(devFw, fwList[i]) >= 0)
                {
                    appCompatibleState = AppCompatibleState.Compatible;
                    break;
                }
            }
            return appCompatibleState;
        }

        /// <summary>
        /// Same lookup as the firmware step, exposed so callers can list the revisions for a family
        /// and version directly.
        /// </summary>
        public List<string> GetAppFirmwareRevisions(ushort familyID, string fwVersion)
        {
            if (_appDb.IsOpen == false)
            {
                throw new Exception("Application Compatibility Database Not Open.");
            }

            string familyIdStr = string.Format("{0:X4}", familyID);
            return _appDb.GetFirmwareRevisions(familyIdStr, fwVersion);

        }

        #endregion

        #region Protected Methods

        /* ************************************************************************ */
        protected AppCompatibilityManager()
        {
            _appDb = new AppCompatibilityDB();
        }

        #endregion

        #region Private Methods
        /* ************************************************************************ */
        private bool CheckFamilyIDCompatibility(ushort u16DeviceFamilyID, ushort u16ApplicationFamilyID)
        {
            // Both ids are formatted the same way, so the string comparison is equivalent to
            // comparing the two numbers.
            string strDevFamilyID = u16DeviceFamilyID.ToString("X");
            string strAppFamilyID = u16ApplicationFamilyID.ToString("X");

            bool familyRes = true;
            if (strDevFamilyID.CompareTo(strAppFamilyID) != 0)
                familyRes = false;

            return familyRes;
        }

        /* ************************************************************************ */
        private bool CheckCustomerIDCompatibility(ushort u16DeviceCustomerID, ushort u16ApplicationCustomerID)
        {
            int                 u16DevCust = u16DeviceCustomerID;
            string      strDevCustomerID = u16DevCust.ToString("X");
            string      strAppCustomerID = u16ApplicationCustomerID.ToString("X");

            bool        customerRes = true;
            // A device customer id of 0 accepts any application customer. Otherwise the ids must
            // match; e.g. device 0x12 with application 0x13 gives false.
            if (u16DeviceCustomerID != 0 && strAppCustomerID.CompareTo(strDevCustomerID) != 0)
                customerRes = false;

            return customerRes;
        }

        #endregion
    }
}
