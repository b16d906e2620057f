/*
 * Contract between a host and a plugin. Through IN2ClientPlugin the host exposes network
 * interfaces, devices and a worker queue, and it reports results and progress through two events.
 * A plugin is shown with that host object, a modal flag and a culture name.
 */
using System.Collections.ObjectModel;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.Plugin
{
    public delegate void WorkerResultHandler(object sender, WorkerEventArgs wea);
    public delegate void WorkerProgressWorkHandler(object sender, ProgressBarEventArgs wea);
    
    public interface IN2ClientPlugin
    {
        ReadOnlyCollection<JALBERIO.FXCommProN2.Server.Interfaces.IN2NetworkInterface> NetworkInterfaces { get;}
        ReadOnlyCollection<IN2Device> Devices { get; }
        bool EnqueueWorkerRequest(WorkerRequest r);
        bool AbortCurrentRequest();
        event WorkerResultHandler WorkerResultEvent;
        event WorkerProgressWorkHandler WorkerProgressWorkEvent;
    }

    public interface IN2Plugin
    {
        void Show(IN2ClientPlugin p, bool Modal, string cultureInfo);
        void Close();
    }
}
