/*
 * Pairs a source object with a data object for event handlers; the constructor stores both as
 * given, without checking for null, and the properties only read them back.
 */
using System;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client
{
    public class DataEventArgs : EventArgs
    {
        private object _source;
        private object _data;
        
        public DataEventArgs(object source, object data)
        {
            _source = source;
            _data = data;
        }
        public object Source
        {
            get
            {
                return _source;
            }
        }
        public object Data
        {
            get
            {
                return _data;
            }
        }
    }
}
