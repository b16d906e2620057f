using System;
using System.Collections.Generic;

using JALBERIO.CommPro;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    /// <summary>
    /// Abstraction of service behavior related with polling function
    /// Declare Common members or interface for subclasses
    /// Class derived from PollableItem can participate in the polling queue 
    /// and be read by the NetworkDispatcher Polling process
    /// </summary>
    abstract class PollableItem : IPollableItem
    {
        /// <summary>
        /// Rates passed in milliseconds are divided by this, so a rate of 5000 becomes 5 timer
        /// ticks.
        /// </summary>
        private const double POINTS_TIMER_INTERVAL = 1000;  // timer resolution in millisecond

        protected double _pollingRate;
        protected double _previousPollingRate;
        protected int _counter;

        #region Event handler management
        /// <summary>
        /// Event subscription management: Lets client subscribe to events 
        /// triggered by this class
        /// </summary>
        private event ObjectValueChangedHandler _objectValueChangedEvent;


        public PollableItem()
        {
            // Defaults to 5 ticks with the counter starting at 60.
            _previousPollingRate = _pollingRate = 5;
            _counter = 60;
        }

        public PollableItem(double pollingRate)
        {
            // For example, 2000 ms gives a rate of 2. The counter starts at 60 whatever rate is
            // given.
            _previousPollingRate = _pollingRate = pollingRate / POINTS_TIMER_INTERVAL;
            _counter = 60;
        }

        /// <summary>
        /// Interface method that allow clients to be notified when an Object value is changed
        /// </summary>
        public event ObjectValueChangedHandler ObjectValueChangedEvent
        {
            // Synchronized so that concurrent subscribe and unsubscribe calls do not lose a
            // handler while the delegate is combined.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add 
            {
                _objectValueChangedEvent = (ObjectValueChangedHandler)Delegate.Combine(_objectValueChangedEvent, value);
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                _objectValueChangedEvent = (ObjectValueChangedHandler)Delegate.Remove(_objectValueChangedEvent, value);
            }
        }
        #endregion


        public double PollingRate
        {
            // The getter returns the last rate that was not 101, so setting 101 changes only the
            // internal rate and leaves the reported rate unchanged.
            get { return _previousPollingRate; }
            set 
            {
                _pollingRate = value;
                if (value != 101)
                    _previousPollingRate = value;
            }
        }

        public int Counter
        {
            get { return _counter; }
            set { _counter = value; }
        }

        protected void _fireObjectValueChange(object sender)
        {
            // The null check skips firing when there are no subscribers. The field is read twice,
            // so a handler removed between the check and the call can still race.
            if (_objectValueChangedEvent != null)
                _objectValueChangedEvent(sender);
        }        
    }
}
