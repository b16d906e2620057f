/*
 * Declares the wizard manager contract for a test run. Callers start or stop the test, read the
 * table or the last result, and get a bool back from each call. Progress, start, end, stop, table,
 * last-result and error outcomes arrive as events. Error messages and two lists of device data can
 * be read, and FreeResources is offered for cleanup.
 */
using System.Collections.Generic;
using System;

namespace JALBERIO.CommPro.VMA.Interfaces
{
    public interface IFxVMAWizardManager
    {
        event VMAPBarHandler TestProgressBarUpdateEvent;
        event EventHandler<TestProgressEventArgs> TestProgressEvent;

        event EventHandler<EventArgs> ReadTableEvent;
        event EventHandler<EventArgs> ReadLastResultEvent;
        event EventHandler<EventArgs> ReadLastResultEventError;

        event EventHandler<EventArgs> TestStartEvent;
        event EventHandler<EventArgs> TestEndEvent;
        event EventHandler<EventArgs> StopTestEvent;

        event EventHandler<ProgressMessageEventArgs> ProgressMessageEvent;

        float EstimatedTestTime { get; set; }
        int NumOfSteps { get; set; }

        float Factor { get; }

        /** Methods */
        bool StartTest();
        bool StopTest();
        bool ReadTable();
        bool ReadLastTestResult();
        // Error handling
        List<ErrorMessage> ErrorMessages { get; }

        List<IFxVMADeviceData> KOfxVmaDevList();
        List<IFxVMADeviceData> IFxVMADeviceDatas();
        void FreeResources();
    }
}
