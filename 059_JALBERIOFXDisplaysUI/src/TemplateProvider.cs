/*
 * Adapts a display application's templates to the generic template-picker interface by wrapping
 * each one in a DisplayTemplate. The parameterless lookup keeps only templates that support the
 * device of the application's first device application. The path lookup returns every template
 * found under the path, unfiltered.
 */
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Templates;
using JALBERIO.UI.Controls;
using JALBERIO.UI.Forms;

namespace JALBERIO.FX.Displays.UI
{
    internal class TemplateProvider : ITemplateProvider
    {
        private IDisplay m_display;

        private string m_deviceName;

        public TemplateProvider( IDisplayApplication app )
        {
            this.m_display = app.Display;
            // The device name is read once here from the first device application, so later device
            // changes do not affect filtering.
            this.m_deviceName = app.ControlApplication.DeviceApplications[ 0 ].Device.Name;
        }

        #region ITemplateProvider Members

        public IEnumerable<ITemplate> GetAvailableTemplates( string path )
        {
            var result = new List<ITemplate>();
            // No device filtering happens here, unlike the parameterless overload.
            foreach ( IDisplayApplicationTemplate dat in m_display.GetAvailableTemplates( path ) )
            {
                result.Add( new DisplayTemplate( dat ) );
            }
            return result;
        }

        public IEnumerable<ITemplate> GetAvailableTemplates()
        {
            var result = new List<ITemplate>();
            foreach ( IDisplayApplicationTemplate dat in m_display.GetAvailableTemplates() )
            {
                if ( dat.SupportsDevice( this.m_deviceName ) )
                {
                    result.Add( new DisplayTemplate( dat ) );
                }
            }
            return result;
        }

        #endregion
    }
}
