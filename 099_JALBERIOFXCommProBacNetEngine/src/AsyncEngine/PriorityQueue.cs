using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine
{
    /// <summary>
    /// This class implements a priority queue using a list fix length.  It 
    /// is synchronised and is generated with an empty queue and full queue event.
    /// </summary>
    public class PriorityQueue
    {
        // while the queue is being flushed, the bSema call be locked
        public bool bSema;

        // the queue
        List<WorkerRequest> _list;

        // the length of the dimension of queue
        private int _dimension;

        /// <summary>
        /// This delegate handle the the queue empty event.
        /// </summary>
        /// <param name="sender">the object sender</param>
        public delegate void QueueEmptyHandler(object sender);

        /// <summary>
        /// This delegate handle the the queue full event.
        /// </summary>
        /// <param name="sender">the object sender</param>
        public delegate void QueueFullHandler(object sender);

        // a sempahore to indicate that the queue is empty/full
        // not synchronised really, but it is only informational for client code
        // so the occassional false positive/negative isn't a big deal...
        private QueueEmptyHandler _queueEmptyHandler;
        private QueueFullHandler _queueFullHandler;

        /// <summary>
        /// This is the event where the queue(array) should be empty.
        /// </summary>
        public event QueueEmptyHandler QueueEmptyEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _queueEmptyHandler += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _queueEmptyHandler -= value;
            }
        }

        /// <summary>
        /// This event indicate that the queue(array) is full.
        /// </summary>
        public event QueueFullHandler QueueFullEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _queueFullHandler += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _queueFullHandler -= value;
            }
        }

        /// <summary>
        /// The capacity is fixed here; Enqueue refuses any request once Count reaches dim, so a dim
        /// of zero or less accepts nothing.
        /// </summary>
        public PriorityQueue(int dim)
        {
            _dimension = dim;
            _list = new List<WorkerRequest>(dim);
        }

        /// <summary>
        /// This function returns the enumerator that iterates through a collection on the queue length.
        /// </summary>
        /// <returns>Return an IEnumerator that can be used to iterate through the collection. </returns>
        public IEnumerator<WorkerRequest> GetEnumerator()
        {

            return _list.GetEnumerator();
        }

        // return the length of list
        /// <summary>
        /// This accessor function returns the length of queue/array. 
        /// </summary>
        public int Count
        {
            get
            {
                int length = 0;
                // Locks on the instance itself, the same lock the other members take, so a read
                // never overlaps an Enqueue, Dequeue or Sort.
                lock (this)
                {
                    length = _list.Count;
                }

                return length;
            }
        }

        /// <summary>
        /// This accessor function returns a boolean value if the queue/array is full. 
        /// </summary>
        public bool IsFull
        {
            get
            {
                // if the length of queue is equal with the dimension of array
                if (_list.Count == _dimension)
                    return true;

                return false;
            }
        }

        /// <summary>
        /// This function is to determine of the worker request is found in the array. 
        /// </summary>
        /// <param name="request">WorkerRequest class</param>
        /// <returns>If it is found return true otherwise return false.</returns>
        public bool Contains(WorkerRequest request)
        {
            lock (this)
            {

                for (int i = 0; i < _list.Count; i++)
                {
                    // Two requests count as the same when object number, procedure type and
                    // priority all match; other fields are ignored.
                    if ((request.Key.ObjectNumber.Equals(_list[i].Key.ObjectNumber)) &&
                        _list[i].ProcedureType == request.ProcedureType &&
                        _list[i].Priority == request.Priority)
                        return true;
                }
                return false;
            }
        }

        /// <summary>
        /// This function places request to the end of the array, then sorts in ascnding order.  Throws an event if the array is full.
        /// </summary>
        /// <param name="req">WorkerRequest class</param>
        public void Enqueue(WorkerRequest req)
        {
            // lock the sema
            bSema = true;

            // The add and the re-sort happen under one lock, so no reader sees the new item before
            // it is placed in order.
            lock (this)
            {
                if (_list.Count < _dimension)
                {
                    // Appending to an already sorted list and re-sorting keeps the head of the
                    // list as the smallest request by CompareTo.
                    _list.Add(req);
                    Sort();
                }
                else
                {
                    // queue is full inform client
                    if (_queueFullHandler != null) _queueFullHandler(this);
                    bSema = false;
                    // bSema is cleared before throwing so a full queue does not leave it set.
                    throw new Exception("Queue is full!");
                }
            }

            bSema = false;
        }

        /// <summary>
        /// This function returns the first element of the queue, removes it from the queue. Throws exceptions if queue is empty or full. 
        /// </summary>
        /// <returns>Return a WorkerRequest.</returns>
        public WorkerRequest Dequeue()
        {
            lock (this)
            {
                try
                {
                    // The head is always the smallest request by CompareTo, because every Enqueue
                    // re-sorts.
                    WorkerRequest req = _list[0];
                    _list.RemoveAt(0);
                    return req;
                }
                catch (ArgumentOutOfRangeException)
                {
                    // client requested an element, but queue was empty
                    // better inform him
                    if (_queueEmptyHandler != null) _queueEmptyHandler(this);
                    throw new Exception("Queue is empty!");
                }
            }
        }

        /// <summary>
        /// This function sorts the queue using insertion sort method.  Throws an exception for sort if any.
        /// </summary>
        public void Sort()
        {
            WorkerRequest p;
            int j;

            lock (this)
            {
                try
                {
                    // Insertion sort is stable, so requests that compare equal keep their order of
                    // arrival. Over an almost sorted list it costs about one pass.
                    for (int i = 1; i < _list.Count; i++)
                    {
                        p = _list[i];

                        j = i - 1;
                        // Moves each larger neighbour one slot right until p fits. For example,
                        // with values 1, 3 and 2, the 3 shifts up and the 2 lands at index 1.
                        while ((j >= 0) && (_list[j].CompareTo(p) > 0))
                        {
                            _list[j + 1] = _list[j];
                            j--;
                        }
                        _list[j + 1] = p;
                    }
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// This function retrieves a worker request from the list based on a hash code supplied by caller.
        /// this function is used to delete the worker requests from the list. 
        /// </summary>
        /// <param name="hash">the hash code to identify an item</param>
        public void RemoveRequestByHash(int hash)
        {
            lock (this)
            {
                // Walks backwards so RemoveAt does not shift items that are still to be checked;
                // every match is removed, not only the first.
                for (int i = _list.Count - 1; i >= 0; i--)
                {
                    if (_list[i].HashCode == hash)
                    {
                        _list.RemoveAt(i);
                    }
                }
            }
        }

        /// <summary>
        /// This function clears the whole list. 
        /// </summary>
        public void Clear()
        {
            lock (this)
            {
                _list.Clear();
            }
        }
    }

}
