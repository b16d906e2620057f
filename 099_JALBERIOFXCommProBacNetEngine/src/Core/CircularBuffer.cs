/*
 * Hands out controllers from a shared list in round-robin order, one per call, and wraps back to
 * the first entry after the last. The list is held by reference, so entries added or removed
 * elsewhere are seen on the next call. An index left past the end of a list that has shrunk
 * restarts at zero.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Core
{
    internal class CircularBuffer
    {
        private IList<IController> _polledDevicesList;
        private Int32 _currentPos;

        public CircularBuffer()
        {
            // -1 marks that SetBuffer has not been called yet, and Get throws until it is.
            _currentPos = -1;
        }

        public void SetBuffer(IList<IController> list)
        {
            _polledDevicesList = list;
            Reset();
        }

        /// <summary>
        /// start int pos 0
        /// </summary>
        public void Reset()
        {
            _currentPos = 0;
        }

        /// <summary>
        /// return a Controller in the actual position and increment position.
        /// the index pos is circular if _polledDevicesList.Count change
        /// </summary>
        public IController Get()
        {
            IController dev = null;

            if (_currentPos == -1)
            {
                throw new ArgumentOutOfRangeException("No buffer set");
            }

            // Covers a list that shrank since the last call. For example, an index of 3 with a
            // list now holding 2 entries restarts at 0.
            if (_currentPos >= _polledDevicesList.Count)
            {
                _currentPos = 0;
            }

            if (_currentPos < _polledDevicesList.Count)
            {
                dev = _polledDevicesList[_currentPos];
                _currentPos++;

                if (_currentPos == _polledDevicesList.Count)
                {
                    _currentPos = 0;
                }
            }
            else
            {
                // Reached only for an empty list: the index has just been set to 0 and Count is 0.
                throw new ArgumentOutOfRangeException("Error looping the buffer");
            }

            return dev;
        }

    }
}
