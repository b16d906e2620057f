using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace JALBERIO.UI.Controls
{
    /// <summary>
    /// ListView with double buffering that also disposes any items implementing IDisposable, both
    /// when they are removed and when the view is disposed.
    /// </summary>
    public class DoubleBufferListView : ListView, IDisposable
    {
        private bool _disposed;

        public DoubleBufferListView()
        {
            this.SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            // Without EnableNotifyMessage, OnNotifyMessage is never called and the erase filter
            // below has no effect.
            this.SetStyle(ControlStyles.EnableNotifyMessage, true);
        }

        /// <summary>
        /// Mono's label editor ends the edit on Return's key-down, then takes in the line break the
        /// key types before it hands the label on: that character goes no further. (The editor is
        /// the view's only child control that takes keys.)
        /// </summary>
        protected override bool ProcessKeyPreview(ref Message m)
        {
            // WM_CHAR of a carriage return or a line feed.
            if (m.Msg == 0x102 && (m.WParam.ToInt32() == '\r' || m.WParam.ToInt32() == '\n'))
            {
                return true;
            }
            return base.ProcessKeyPreview(ref m);
        }

        protected override void OnNotifyMessage(Message m)
        {
             //Filter out the WM_ERASEBKGND message
            if (m.Msg != 0x14)
            {
                base.OnNotifyMessage(m);
            }
        }         
			
        /// <summary>
        /// Remove an item and dispose it if it implements
        /// the IDisposable interface.
        /// </summary>
        /// <param name="item"></param>
        public void Remove(ListViewItem item)
        {
            //If the item supports IDisposable then call the dispose.
            if(item is IDisposable)
            {
                (item as IDisposable).Dispose();
            }

            //Remove it
            this.Items.Remove(item);
        }

        /// <summary>
        /// Dispose of our items then call the base object.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            this._Dispose(disposing);
            base.Dispose(disposing);
        }

        /// <summary>
        /// Cast each object in our Items collection to an
        /// IDisposable type and call its Dispose method.
        /// </summary>
        /// <param name="disposing"></param>
        private void _Dispose(bool disposing)
        {
            //If we've not been disposed then proceed.
            if(!this._disposed)
            {
                if(disposing)
                {
                    // Items are disposed but left in the collection.
                    foreach (ListViewItem item in this.Items)
                    {
                        //Dispose of the item if it supports it.
                        if(item is IDisposable)
                        {
                            (item as IDisposable).Dispose();
                        }
                    }
                }
            }
            // Set even when disposing is false, so later calls skip the item disposal.
            this._disposed = true;
        } 
        
    }
}
