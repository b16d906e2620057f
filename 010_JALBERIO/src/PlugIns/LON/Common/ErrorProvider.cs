/*
 * Handler type for reporting an application exception raised by a viewer control.
 */
using System;

namespace JALBERIO.PlugIns.LON.Common
{
    public delegate void ErrorProvider(NVsViewerControl sender, ApplicationException ex);
}
