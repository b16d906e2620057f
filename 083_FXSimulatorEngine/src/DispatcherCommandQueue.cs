using System;
using System.Collections.Generic;
using System.Collections;
using System.Threading;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Threading;
using JALBERIO.FX;

namespace FXSimulatorEngine
{
    /// <summary>
    /// A non-generic Queue with its own thread. It hands each command to DequeuedElement one at a
    /// time in FIFO order. The handler runs on that thread, so a slow handler such as a Step delays
    /// every later command.
    /// </summary>
    public class DispatcherCommandQueue : Queue, IDisposable
    {
        public delegate eErrorCode DequeuedElementEventHandler(eCommand command);
        public event DequeuedElementEventHandler DequeuedElement;

        #region Private Members
        private Mutex mtQueue;
        private Thread thQueue;
        //This is the suspend flag for the thread 
        private SuspendRequestor suspendQueue = new SuspendRequestor();
        private bool disposed;
        private bool CloseQueueThread;
        #endregion

        /// <summary>
        /// Constructors that creates a thread for the queue.
        /// </summary>
        public DispatcherCommandQueue()
        {
            this.disposed = false;
            this.CloseQueueThread = false;
            this.mtQueue = new Mutex();
            this.thQueue = new Thread(QueueThread);
            this.thQueue.Name = "Queue Dispatcher Thread";
            // Started at once; with nothing queued, it suspends on its first pass.
            this.thQueue.Start();    //the thread is initially suspended because the queue is empty
        }


        #region IDisposable Members
        /// <summary>
        /// Method used to free managed and unmanaged resources.
        /// Disposes of the Queue thread.
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if ( disposing &&  !this.disposed)
            {
                
                // The flag must be set before Resume so the woken thread leaves its loop. Commands
                // still queued are not executed, and the thread is not joined.
                this.CloseQueueThread = true;
                suspendQueue.Resume();
                
                disposed = true;
            }

        }

        /// <summary>
        /// Implements the Dispose function from IDisposable
        /// </summary>
        public void Dispose()
        {
            // This object will be cleaned up by the Dispose method.
            // Therefore, you should call GC.SupressFinalize to take this object off the finalization queue 
            // and prevent finalization code for this object from executing a second time.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Destructor that calls the Dispose method
        /// </summary>
        ~DispatcherCommandQueue()
        {
            Dispose(false);
        }

        #endregion

        #region Methods overriding

        /// <summary>
        /// Enqueues an element to the queue and resumes the Queue thread. Overrides Queue's Enqueue method.
        /// </summary>
        /// <param name="obj">Object to be enqueued</param>
        public override void Enqueue(object obj)
        {
            // The mutex covers Enqueue and Dequeue. QueueThread reads Count outside it, which
            // holds only because that thread is the sole caller of Dequeue.
            this.mtQueue.WaitOne();
            base.Enqueue(obj);	//enqueue the element
            this.mtQueue.ReleaseMutex();
            //Resume the thread iff it was suspended
            suspendQueue.Resume();
        }

        /// <summary>
        /// Dequeues an element from the queue. Overrides Queue's Dequeue method.
        /// </summary>
        /// <returns>Object that has been dequeued.</returns>
        public override object Dequeue()	//dequeue the element
        {
            this.mtQueue.WaitOne();
            object obj = base.Dequeue();
            this.mtQueue.ReleaseMutex();
            return obj;
        }
        #endregion

        /// <summary>
        /// Thread function executed by the queue. It dequeues objects and alerts the Dispatcher.
        /// </summary>
        private void QueueThread()
        {
            while ( !this.CloseQueueThread )
            {
                Thread.Sleep(1);
                if (this.Count > 0)
                {
                    object obj = null;
                    obj = this.Dequeue();
                    eCommand command = (eCommand)obj;
                    // A handler must be subscribed before the first command arrives. Dispatcher
                    // does this in its constructor. The handler's result is ignored here.
                    this.DequeuedElement(command);
                }
                else
                    suspendQueue.Suspend();


            }

            // The queue thread is the last user of the mutex, so it releases the handle on exit.
            this.mtQueue.Close();
        }
    }
}
