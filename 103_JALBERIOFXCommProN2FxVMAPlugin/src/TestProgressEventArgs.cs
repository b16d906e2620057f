/*
 * Event data holding a message and an optional untyped payload. The one-argument constructor
 * leaves Data null, so handlers should check it before casting.
 */
using System;

namespace JALBERIO.FxCommProN2.FxVMAPlugin
{
    public class TestProgressEventArgs : EventArgs
    {
        string _message;
        object _data;

        public TestProgressEventArgs(string m)
        {
            _message = m;
        }

        public TestProgressEventArgs(string m, object data)
        {
            _message = m;
            _data = data;
        }

        public string Message
        {
            get { return _message; }
        }

        public object Data
        {
            get { return _data; }
        }
    }
}
