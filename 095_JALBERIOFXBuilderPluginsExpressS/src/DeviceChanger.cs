/*
 * Swaps the hardware device behind the first device application of the shared ExpressContext
 * template and makes the header and event list match it. ChangeDevice sets the device and rebuilds
 * the header through ApplicationHeaderBuilder. The template keeps its own header fields, but the
 * device name and firmware version come from the new device. It then replaces all events with a
 * clone of the device's system event template, if the device has one. RestoreGenericDevice runs
 * that change with the platform's generic device, then selects it only for the ChannelsDeployer
 * calls that reset localization and remap channels.
 */
using JALBERIO.Common.Events;
using JALBERIO.FX.Applications.Data;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class DeviceChanger
    {
        ExpressContext m_Context;

        public DeviceChanger(ExpressContext oContext)
        {
            m_Context = oContext;
        }

        public void ChangeDevice(JALBERIO.FXBuilder.Plugins.Express.Server.IOM.DeviceIOMCouple oDevIOM)
        {
            // Only the first device application is changed, so the template must hold at least
            // one.
            m_Context.ApplicationTemplate.DeviceApplications[0].Device = oDevIOM.FxDevice;

            ApplicationHeaderBuilder headerChanger = new ApplicationHeaderBuilder();

            headerChanger.AddHeader(
                m_Context.ApplicationTemplate.Header.Name,
                m_Context.ApplicationTemplate.Header.Category,
                m_Context.ApplicationTemplate.Header.Model,
                "",
                "",
                m_Context.ApplicationTemplate.Header.Code,
                m_Context.ApplicationTemplate.Header.Tool,
                m_Context.ApplicationTemplate.Header.UnitSystem,
                oDevIOM.FxDevice.Name,
                oDevIOM.FxDevice.FWVersion,
                m_Context.ApplicationTemplate.Header.FileVersion.ToString(),
                m_Context.ApplicationTemplate.Header.LastModification.ToString(),
                m_Context.ApplicationTemplate.Header.SysLib);

            m_Context.ApplicationTemplate.LoadHeader(headerChanger.GetResult());

            // Events are cleared before the check, so a device without a system event template
            // leaves the application with no events at all.
            m_Context.ApplicationTemplate.DeviceApplications[0].Events.Clear();
            if (oDevIOM.FxDevice.EventsConfiguration != null && oDevIOM.FxDevice.EventsConfiguration.SystemEventTemplate != null)
            {
                ILogicEvent e0 = oDevIOM.FxDevice.EventsConfiguration.SystemEventTemplate as ILogicEvent;
                // The name is set on the device's own template object before cloning, so that
                // template keeps the new name too.
                e0.Name = "System Events";
                ILogicEvent sysEvent = JALBERIO.Utilities.Cloning.CloningUtility.Clone<ILogicEvent>(e0);
                // Picks the first state in the clone whose Value is 1, which is then enabled
                // together with UI sending and broadcast.
                ILogicEventState sysState = sysEvent.States.Find(delegate(ILogicEventState st)
                        {
                            return st.Value == 1;
                        });
                sysState.IsEnabled = true;
                sysEvent.SendUI = true;
                sysEvent.Broadcast = true;

                m_Context.ApplicationTemplate.DeviceApplications[0].Events.Add(sysEvent);
            }
        }




        public void RestoreGenericDevice()
        {
            ChangeDevice(m_Context.PlatformGenericDevice);

            // The selection is set only around the ChannelsDeployer calls and reset to null
            // afterwards, so no device stays selected when this returns normally.
            m_Context.SelectedDeviceIOM = m_Context.PlatformGenericDevice;
            ChannelsDeployer oCD = new ChannelsDeployer(m_Context);
            oCD.ResetGenericObjectLocalization();
            oCD.RemapAllChannels();

            m_Context.SelectedDeviceIOM = null;
        }
    }
}
