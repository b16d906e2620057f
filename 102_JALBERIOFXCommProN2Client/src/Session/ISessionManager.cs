/*
 * Session manager that loads a session from a stream, saves it through an XML writer and can abort
 * a load. Events report device loading and removal, load execution, abort and load.
 */
using System;
using System.IO;
using System.Xml;

namespace JALBERIO.FXCommProN2.Client.Session
{
    public interface ISessionManager
    {
        event EventHandler<SessMgrLoadDevicesEventArgs> LoadDevices;
        event EventHandler<EventArgs> RemoveDevices;
        event EventHandler<SessMgrLoadExecuteEventArgs> LoadExecuteEvent;
        event EventHandler<EventArgs> LoadAbortEvent;
        event EventHandler<SessMgrLoadEventArgs> SessMgrLoadEvent;
        
        void Load(Stream str);
        void Save(XmlTextWriter x);
        void Abort();

    }
}
