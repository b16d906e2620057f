/*
 * Event data for one status line during session loading: an operation name, its text, and the
 * colour to draw that text in.
 */
using System;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Drawing;

namespace JALBERIO.FXCommProN2.Client.Session
{
    public class SessMgrLoadEventArgs : System.EventArgs
    {
        #region CONSTRUCTOR
        /// <summary>
        /// Stores the three values as given, without any checks.
        /// </summary>
        public SessMgrLoadEventArgs(string operation, string text, Color txtColor)
        {
            _operation = operation;
            _text = text;
            _color = txtColor;
        }
        #endregion
        #region PRIVATE_MEMBERS
        private string _operation;
        private string _text;
        private Color _color; 
        #endregion
        #region PUBLIC_ACCESSORS
        public string Operation { get { return _operation; } }
        public string Text { get { return _text; } }
        public Color TxtColor { get { return _color; } }
        #endregion
    }
}
