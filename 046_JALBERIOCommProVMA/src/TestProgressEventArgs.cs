/*
 * Read-only event data pairing a message with an untyped Data object. The one-argument constructor
 * leaves Data null, so handlers must check for null and cast Data to the type the sender supplied.
 */
using System;
using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA
{
    public class TestProgressEventArgs : System.EventArgs
    {
        private string _message;
        private object _data;
        /// <summary>
        /// Costruirtore EventArgs
        /// </summary>
        /// <param name="m"></param>
        public TestProgressEventArgs(string m)
        {
            _message = m;
        }
        /// <summary>
        /// Costruirtore EventArgs
        /// </summary>
        /// <param name="m"></param>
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
