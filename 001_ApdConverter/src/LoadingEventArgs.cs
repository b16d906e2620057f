using System;

namespace ApdConverter
{
    /// <summary>
    /// Progress of a conversion: how far it is, in percent, and the step it is on.
    /// </summary>
    public class LoadingEventArgs : EventArgs
    {
        private int _percent;
        private string _text;

        public LoadingEventArgs(int percent, string text)
        {
            _percent = percent;
            _text = text;
        }

        public int Percent
        {
            get { return _percent; }
        }

        public string Text
        {
            get { return _text; }
        }
    }
}
