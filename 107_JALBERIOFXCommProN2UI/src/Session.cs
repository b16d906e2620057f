/*
 * Each Session builds its own Settings with default values and exposes that same instance through
 * the Settings property.
 */
using JALBERIO.FXCommProN2.Client;
using System.Resources;

namespace JALBERIO.FXCommProN2.UI
{
    class Session
    {
        private Settings _settings;              

        public Session(ResourceManager rsm)
        {            
            _settings = new Settings();
        }

        public Settings Settings
        {
            get { return _settings; }
        }
       
    }
}
