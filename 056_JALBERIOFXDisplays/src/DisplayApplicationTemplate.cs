/*
 * Holds a display application template's name, description and source file, plus an optional
 * device filter that decides which devices the template applies to; an empty filter admits every
 * device.
 */
namespace JALBERIO.FX.Displays
{
    #region USING DIRECTIVES

    using System;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Templates;
    
   
    #endregion

    class DisplayApplicationTemplate :IDisplayApplicationTemplate
    {

      
        private string _name;
        private string _description;
        private string _file;
        private string _deviceFilter;
        public DisplayApplicationTemplate(string name, string description, string file, string deviceFilter)
        {
            _name = name;
            _description = description;
            _file = file;
            // The filter is trimmed once here, so a null filter throws, and a filter of only
            // spaces becomes empty and admits all devices.
            _deviceFilter = deviceFilter.Trim();
        }

        public DisplayApplicationTemplate(string name, string description, string file)
            : this(name, description, file, "")
        {
            
        }

        #region IDisplayApplicationTemplate

        public string Name
        {
            get { return _name ; }
        }

        public string Description
        {
            get { return _description; }
        }

        public string SourceFile
        {
            get { return _file; }
        }

        public bool SupportsDevice(string deviceName)
        {
            bool supported = true;
            // Matching is a substring test on the whole filter string: with filter "A1 B2", device
            // "B2" is supported and "C3" is not.
            if ((!string.IsNullOrEmpty(_deviceFilter)) && (!_deviceFilter.Contains(deviceName)))
            {
                supported = false;
            }
            return supported;
        }

        #endregion
    }
}
