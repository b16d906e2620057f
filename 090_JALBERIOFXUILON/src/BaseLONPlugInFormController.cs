using System;
using System.Collections.Generic;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.Types;

namespace JALBERIO.FX.UI.LON
{
    /// <summary>
    /// Base controller for LON operations
    /// </summary>
    public abstract class BaseLONPlugInFormController
    {
        protected TabPagePoints _pagePoints;
        protected TabPageFunctionalBlocks _pageFunctionalBlocks;
        protected TabPageProgramID _pageProgramID;
        protected TabPageNetworkTuning _pageNetworkTuning;
        protected List<TabPageExt> m_oListTabs = new List<TabPageExt>();

        /// <summary>
        /// Constructor
        /// </summary>
        protected BaseLONPlugInFormController()
        {
        }

        /// <summary>
        /// LON Profile
        /// </summary>
        public abstract LONProfile Profile { get; }
        /// <summary>
        /// Measure system
        /// </summary>
        public abstract MeasureSystem MeasureSystem { get; }
        /// <summary>
        /// Device name
        /// </summary>
        public abstract string DeviceName { get; }
        /// <summary>
        /// Type builder
        /// </summary>
        public abstract TypeBuilderEx TypeBuilder { get; }
        /// <summary>
        /// Loads the profile.
        /// </summary>
        public abstract void Load(LONPlugInForm theForm, JALBERIO.Common.DBConnections connections);
        /// <summary>
        /// Save the profile created.
        /// </summary>
        public abstract bool ApplyChanges();
        /// <summary>
        /// Generates the XIF File.
        /// </summary>
        public abstract void GenerateXifFile();
        /// <summary>
        /// Launch the documentation form.
        /// </summary>
        public abstract void ShowDocumentation();
        /// <summary>
        /// Gets the profile created
        /// </summary>
        public abstract LONProfile OutProfile { get; }

        /// <summary>
        /// Reload the data in a specific tab
        /// </summary>
        /// <param name="nTabIndex">Index of tab to reload</param>
        public virtual void RefreshTab(int nTabIndex)
        {
            // Valid indexes run from 0 to Count-1. An empty tab list rejects every index.
            if (nTabIndex < 0 || nTabIndex > m_oListTabs.Count - 1)
                throw new System.Exception("Parameter \"nTabIndex\" out of Range");

            m_oListTabs[nTabIndex].Load();
        }
    }
}
