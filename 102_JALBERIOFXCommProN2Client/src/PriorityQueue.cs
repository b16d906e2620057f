using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using System.Runtime.CompilerServices;

namespace JALBERIO.FXCommProN2.Client
{
    //PRIORITY QUEUE
    class PriorityQueue
    {
        // Delegati utilizzati per gli eventi riguardanti la coda
        public delegate void QueueEmptyHandler(Object sender);
        public delegate void QueueFullHandler(Object sender);

        //_list e' l'effettiva struttura dati a coda
        private List<WorkerRequest> _list;

        //Variabile che ci indica l'effettiva dimensione della coda
        private Int32 _dimension;

        //Mutex
        public Boolean bSema;

        private QueueEmptyHandler _queueEmptyHandler;
        private QueueFullHandler _queueFullHandler;

        // Gestione degli eventi della coda
        public event QueueEmptyHandler QueueEmptyEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this._queueEmptyHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this._queueEmptyHandler -= value;
            }
        }


        public event QueueFullHandler QueueFullEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this._queueFullHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this._queueFullHandler -= value;
            }
        }


        //Costruttore della PriorityQueue. Riceve in ingresso la dimensione che 
        //sarà massima per la nostra coda
        public PriorityQueue(int dim)
        {
            // dim is the fixed capacity; Enqueue refuses any item past it.
            this._dimension = dim;
            this._list = new List<WorkerRequest>(dim);
        }

        // Enumeratore della coda
        public IEnumerator<WorkerRequest> GetEnumerator()
        {
            return this._list.GetEnumerator();
        }

 
        //Coda piena?
        public Boolean IsFull
        {
            get
            {
                if (this._list.Count != this._dimension)
                    return false;
                return true;
            }
        }
        public Int32 Count
        {
            get 
            {
                int num=0;
                // ###### Entering critical Section...
                lock (this)
                {
                    num= this._list.Count;
                }
                // ###### Leaving critical Section...
                return num;
            }
        }

        //Contiene la coda un certo elemento?
        public Boolean Contains(WorkerRequest request)
        {
            // ###### Entering critical Section...
            lock (this)
            {
                for (int i = 0; i < this._list.Count; i++)
                {
                    // Equality is decided by Key only, not by reference.
                    if (request.Key.Equals(this._list[i].Key))
                    {
                        return true;
                    }

                }
            }
            // ###### Leaving critical Section...
            return false;
          
        }

        //Aggiungiamo un elemento alla coda
        public void Enqueue(WorkerRequest req)
        {
            // bSema stays true while an insert is in progress and is cleared on both the success
            // and the full paths.
            this.bSema = true;
            // ###### Entering critical Section...
            lock (this)
            {
                // Se la lista non è piena ho spazio per mettere un nuovo elemento
                if (this._list.Count < this._dimension) 
                {
                    //Aggiungo l'elemento alla lista mantenendola ordinata per priorità
                    this._list.Add(req);
                    // The list is re-sorted after every insert, so index 0 always holds the item
                    // that CompareTo ranks lowest.
                    this.Sort();
                }
                else
                {
                    //Innesto l'evento QueueFullEvent
                    if (this._queueFullHandler != null)
                        this._queueFullHandler(this);
                    this.bSema = false;
					throw new WorkerException("Queue is full!");
                }
            }
            // ###### Leaving critical Section...
            this.bSema = false;
        }

        //Togliamo un elemento dalla coda
        public WorkerRequest Dequeue()
        {
            // ###### Entering critical Section...
            lock (this)
            {
                try
                {
                    // Index 0 is the head, because Sort keeps the list in ascending CompareTo
                    // order.
                    WorkerRequest req = this._list[0]; //Prendo l'oggetto che si trova in testa come priorità
                    this._list.RemoveAt(0); //Lo tolgo dalla lista / coda
                    return req; //Ritorno l'elemento prelevato
                }
                catch (ArgumentOutOfRangeException)
                {
                    if (this._queueEmptyHandler != null)
                        this._queueEmptyHandler(this); //Innesco l'evento QueueEmptyEvent
					throw new WorkerException("Queue is empty!");
                }
            }
            // ###### Leaving critical Section...
        }

        //Mantiene la coda ordinata per priorità con un ordinamento per inserzione
        //(molto veloce per sequenze abbastanza ordinate all'origine)
        public void Sort()
        {
            int i, j;
            WorkerRequest val;

            // ###### Entering critical Section...
            lock (this)
            {
                try
                {
                    // Insertion sort: only strictly greater elements are shifted, so items that
                    // compare equal keep their arrival order (FIFO within a priority).
                    for (i = 1; i < this._list.Count; i++)
                    {
                        val = this._list[i];
                        j = i - 1;
                        while ((j >= 0) && (this._list[j].CompareTo(val) > 0))
                        {
                            this._list[j + 1] = this._list[j];
                            j--;
                        }
                        this._list[j + 1] = val;
                    }
                }
                catch
                {
                }
            }
            // ###### Leaving critical Section...
        }

        public void RemoveQueuedDownload()
        {
            List<WorkerRequest> ListToRemove = new List<WorkerRequest>();
            Boolean trovato = false;
            
            // Scanning in priority order: the first UpdateIDs or FirmwareDownload starts the cut.
            // That UpdateIDs request is kept, but that FirmwareDownload is removed, and every
            // request after it is removed too.
            lock (this)
            {
                foreach (WorkerRequest req in _list)
                {
                    if ((trovato == false) && (req.ProcedureType == ProcedureType.UpdateIDs))
                    {
                        trovato = true;
                    }
                    else
                    {
                        if ((trovato == false) && (req.ProcedureType == ProcedureType.FirmwareDownload))
                        {
                            trovato = true;
                            ListToRemove.Add(req);
                        }
                        else
                        {
                            if (trovato == true)
                            {
                                ListToRemove.Add(req);
                            }
                        }
                    }
                }
            
                foreach (WorkerRequest req in ListToRemove)
                {
                    _list.Remove(req);
                }
            }
        }

        public void RemoveRequestsByPriority(Byte prio)
        {
            List<WorkerRequest> ListToRemove = new List<WorkerRequest>();
            // Every request whose Priority equals prio is removed, not just the first.
            lock (this)
            {
                foreach (WorkerRequest req in _list)
                {
                    if (req.Priority == prio)
                        ListToRemove.Add(req);
                }
                foreach (WorkerRequest req in ListToRemove)
                {
                    _list.Remove(req);
                }
            }
        }
        
        public void RemoveRequestByHash(Int32 hash)
        {
            lock (this)
            {
                // Walking backwards keeps the remaining indices valid after RemoveAt.
                for (int i = _list.Count - 1; i >= 0; i--)
                {
                    if (_list[i].HashCode == hash)
                    {
                        _list.RemoveAt(i);
                    }
                }
            }
        }

        public void RemoveRequestByAddressKey(String DeviceAddress)
        {
            // Per la procedura di accodamento della connessione del device
            Int32 i;

            // ###### Entering critical Section...
            lock (this)
            {
                for (i = 0; i < _list.Count; i++)
                {
                    if (_list[i].Contains(DeviceAddress))
                    {
                        _list.Remove(_list[i]);
                        // Removing shifts the next element into slot i, so i is stepped back to
                        // check it as well.
                        i--;
                    }
                }
            }
            // ###### Leaving critical Section...
        }

        public void Clear()
        {
            // ###### Entering critical Section...
            lock (this)
            {
                _list.Clear();
            }
            // ###### Leaving critical Section...
        }
    }
}
