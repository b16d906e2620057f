using System;
using System.Collections.Generic;
using JALBERIO.Common.Exceptions;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Application;

using JALBERIO.FX.Common;
using JALBERIO.FX.Applications;

public class DeviceApplications : ReadOnlyList<IDeviceApplication>, IDeviceApplications
{
    #region Properties (1) 

    // Indexers (1) 

    /// <summary>
    /// Gets the device application by key.
    /// </summary>
    /// <param name="key">The key.</param>
    /// <returns></returns>
    public IDeviceApplication this[string key]
    {
        // Linear search by exact, case-sensitive key match. Returns null when no application has
        // the key; if keys are duplicated, the first match wins.
        get
        {
            foreach (IDeviceApplication devApp in this)
            {
                if (devApp.Key == key) return devApp;
            }

            return null;
        }
    }
    #endregion Properties 

    #region Methods (2) 

    // Public Methods (2) 

    /// <summary>
    /// Adds a new Device Application
    /// </summary>
    /// <param name="devApp">The Device Application to be added to the collection</param>
    public void Add(IDeviceApplication devApp)
    {
        IApplication app;

        //check if new key is repeated
        string newKey = devApp.Key;
        // The key must be a single prefix character followed by an int. Example: "D7" gives 7. Any
        // other form throws FormatException, and a null or empty key also throws.
        int newLong = Int32.Parse(newKey.Substring(1));

        // With no parent, duplicate keys are not checked and the key is kept as given.
        app = devApp.Application;
        if (app != null)
        {
            // Keeps counting up until the key is unused in the parent application's collection.
            // Example: "D3" taken and "D4" free gives "D4". The new key is always written with a
            // "D" prefix, whatever the original prefix character was.
            while(app.DeviceApplications[newKey] != null)
            {
                newLong += 1;
                newKey = "D"+newLong;
            }
            if (devApp.Key != newKey)
            {
                // Set only when the key changed, because setting Key renames every child key.
                devApp.Key = newKey;
            }
        }
        base.m_innerList.Add(devApp);
    }

    /// <summary>
    /// Removes the specified application from the collection
    /// </summary>
    /// <param name="app"></param>
    public void Remove(IDeviceApplication app)
    {
        m_innerList.Remove(app);
    }


    #endregion Methods 
}
