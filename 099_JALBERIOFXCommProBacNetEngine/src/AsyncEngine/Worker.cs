using System;
using System.Collections.Generic;
using System.ComponentModel;
using JALBERIO.BACnet;
using System.Windows.Forms;
using System.Threading;
using JALBERIO.Utilities.Tracer;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Threading;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine
{
	public class Worker
	{
		#region Declarations

		/// <summary>
		/// The limit is checked in Enqueue before the queue is called, so the queue-full handler is
		/// not reached through Enqueue.
		/// </summary>
		private const Int32 QUEUE_LENGTH = 5000; //Longueur de la file d'attente des requêtes asynchrones
		/// <summary>
		/// Size of the rolling window used for the average run time.
		/// </summary>
		private const Int32 MAX_TIME_QUEUE_LENGHT = 5;//Longueur de la file d'attente des temps d'execution
		/// <summary>
		/// Timer interval in milliseconds; a Windows Forms timer runs Tick on the UI thread and in
		/// practice fires more slowly than this.
		/// </summary>
		private const Int32 TIMER_TICK = 2;      //Tick du timer

		/// <summary>
		/// BackgroundWorker où est exécuté l'opération asynchrone
		/// </summary>
		private BackgroundWorker _bWorker;
		/// <summary>
		/// file d'attente des requêtes en cours, ou en attente de traitement
		/// </summary>
		private PriorityQueue _queue;
		/// <summary>
		/// timer déclenchant la prise de requête pour exécution asynchrone
		/// </summary>
		private System.Windows.Forms.Timer _timer;
		/// <summary>
		/// Requête en cours d'exécution
		/// </summary>
		private WorkerRequest _currentRequest;

		/// <summary>
		/// Taille de la file d'attente de requêtes asynchrones
		/// </summary>
		private int _queueLength;

		/// <summary>
		/// Stays true from dispatch until the completion handler, so the tick never starts a second
		/// request.
		/// </summary>
		private Boolean _waitingForNetworkResponse;

		/// <summary>
		/// Queue de durée d'exécution de la procédure précédente.
		/// </summary>
		private VisitableQueue<double> _timeQueue;

		private double _averageWorkerTime;

		/// <summary>
		/// Timer de performance
		/// </summary>
		private HiPerformanceTimer _performanceTimer;

		/// <summary>
		/// Traitement du résultat sur traitement asynchrone
		/// </summary>
		public delegate void ResultEventHandler(object sender, WorkerEventArgs wea);
		/// <summary>
		/// Evènement du résultat sur traitement asynchrone
		/// </summary>
		public event ResultEventHandler ResultEvent;

		/// <summary>
		/// Traitement de la barre de progression sur traitement asynchrone
		/// </summary>
		public delegate void ProgressBarEventHandler(object sender, ProgressBarEventArgs  pbea);
		/// <summary>
		/// Evènement de progression sur traitement asynchrone
		/// </summary>
		public event ProgressBarEventHandler ProgressBarEvent;

		#endregion

		#region [ constructor ]

		private Int32 _maxTimeQueueLenght = Worker.MAX_TIME_QUEUE_LENGHT;

		/// <summary>
		/// Constructor
		/// </summary>
		public Worker()
		{
			InitializeBackgoundWorker();
			//Valeurs par défaut
			this._waitingForNetworkResponse = false;
			this._queueLength = Worker.QUEUE_LENGTH;
			// Initialisation de la file d'attente
			this._queue = new PriorityQueue(this._queueLength);
			// Both handlers throw, so a queue that raises either event makes the exception escape
			// from the calling code.
			this._queue.QueueEmptyEvent += new PriorityQueue.QueueEmptyHandler(_queue_QueueEmptyEvent);
			this._queue.QueueFullEvent += new PriorityQueue.QueueFullHandler(_queue_QueueFullEvent);
			//_timer et démarrage
			this._timer = new System.Windows.Forms.Timer();
			this._timer.Interval = Worker.TIMER_TICK;
			this._timer.Tick += new EventHandler(_timer_Tick);
			this._timer.Start();

			this._timeQueue = new VisitableQueue<double>(this._maxTimeQueueLenght);
			this._performanceTimer = new HiPerformanceTimer ();
		}

		#endregion

		#region Public Methods
		/// <summary>
		/// ajouter une requête dans la file d'attente
		/// </summary>
		/// <param name="request">requête à ajouter</param>
		/// <returns>-1 requête non enregistrée (file saturée)</returns>
		public int Enqueue(WorkerRequest request)
		{
			Int32 returnValue = 0;
			// A null request or a full queue gives -1; a duplicate request is dropped but still
			// reports 0.
			if (this._queue.Count < this._queueLength && request != null)
			{
				if (!this._queue.Contains(request))
				{
					this._queue.Enqueue(request);
				}
				returnValue = 0;//ok                
			}
			else
			{
				returnValue = -1; //file saturée
			}
			return returnValue;
		}
		/// <summary>
		/// abandonner le traitement d'un worker
		/// </summary>
		public void Cancel()
		{
			// Only acts while a run is in progress. ResultEvent is raised here and again by the
			// completion handler, so listeners may see two cancellations.
			if (this._bWorker.IsBusy == true)
			{
				// Progress reports stop before cancelling, so late progress is not reported for
				// the cancelled request.
				this._bWorker.WorkerReportsProgress = false;
				this._bWorker.CancelAsync();
				this._currentRequest.Procedure.Cancel();
				WorkerEventArgs returnValue = new WorkerEventArgs(this._currentRequest.ProcedureType, ProcedureStatus.Cancelled, ProcedureResult.Unsuccess,this._currentRequest.ProcedureParameters);
				// Throws when nobody has subscribed to ResultEvent.
				this.ResultEvent(this, returnValue);
			}
		}

		/// <summary>
		/// file occupe a X%
		/// </summary>
		public Int32 OccupancyPercent
		{
			get
			{
				double returnValue;
				double eltNumber = System.Convert.ToDouble(this._queue.Count);
				double queueLength = System.Convert.ToDouble(this._queueLength);
				try
				{
					// Division by a double zero gives infinity or NaN rather than an exception, so
					// the catch is not a guard against zero length. Example: 250 queued out of
					// 5000 gives 5.
					returnValue = (eltNumber / queueLength) * 100;
				}
				catch
				{
					returnValue = 0;
				}
				return System.Convert.ToInt32(returnValue);
			}
		}


		/// <summary>
		/// pr le controller display engine permet de supprimer les requetes libafp
		/// </summary>
		public void RemoveRequestByHash(Int32 HashCode)
		{
			this._queue.RemoveRequestByHash(HashCode);
		}


		/// <summary>
		/// abandonner le traitement du worker en cours
		/// </summary>
		public Boolean AbortCurrentRequest()
		{
			//Cancel any operation of the worker
			Boolean returnValue = false;
			// _currentRequest is never cleared, so after the first run this is true even while
			// idle.
			if (this._currentRequest != null)
			{
				this._bWorker.CancelAsync();
				this._currentRequest.Procedure.Cancel();
				returnValue = true;
			}
			return returnValue;
		}

		/// <summary>
		/// abandonner le traitement du worker en cours
		/// </summary>
		public Boolean AbortCurrentRequest(Int32 key)
		{
			//Cancel any operation of the worker
			Boolean returnValue = false;
			// Throws if no request has been dispatched yet, because _currentRequest is still null.
			if (this._currentRequest.Key.Matches(key))
			{
				this._bWorker.CancelAsync();
				this._currentRequest.Procedure.Cancel();
				returnValue = true;
			}
			return returnValue;
		}

		/// <summary>
		/// Vider la file d'attente de requêtes sur traitement asynchrone
		/// </summary>
		public void ClearQueue()
		{
			this._queue.Clear();
		}

		public Boolean HasRequestsPending
		{
			get
			{
				if (this._queue.Count > 0)
				{
					return true;
				}
				return false;
			}
		}

		public Boolean IsBusy
		{
			get
			{
				return this._bWorker.IsBusy;
			}
		}

		/// <summary>
		/// Check whether the queue is full or not
		/// </summary>
		public Boolean IsFull
		{
			get
			{
				return this._queue.IsFull;
			}
		}
		#endregion
		#region Private Methods
		/// <summary>
		/// Methode permettant d'instancier un thread asynchrone en background (background architecture)
		/// </summary>
		private void InitializeBackgoundWorker()
		{
			this._bWorker = new BackgroundWorker();
			this._bWorker.DoWork += new DoWorkEventHandler(_bWorker_DoWork);
			this._bWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(_bWorker_RunWorkerCompleted);
			this._bWorker.ProgressChanged += new ProgressChangedEventHandler(_bWorker_ProgressChanged);
			this._bWorker.WorkerSupportsCancellation = true;
		}

		#endregion

		#region [ Properties ]
		protected PriorityQueue Queue
		{
			get { return this._queue; }
		}		
		#endregion

		#region Events
		/// <summary>
		/// Evènements
		/// </summary>
		private void _queue_QueueEmptyEvent(object sender)
		{
			throw new Exception("_queue_QueueEmptyEvent");
		}
		private void _queue_QueueFullEvent(object sender)
		{
			throw new Exception("_queue_QueueFullEvent");
		}

		/// <summary>
		/// Durée d'exécution du timer, ajout et suppression dans les files d'attentes.
		/// </summary>
		private void _timer_Tick(object sender, EventArgs e)
		{
			//si la file n'est pas bloque,
			//s'il y a quelqe chose a traite,
			//et si on n'est pas en train de ttrae
			//alors on lance et on envoie L'objet request ko
			if (!this._queue.bSema && this._queue.Count > 0 && !this._bWorker.IsBusy && !this._waitingForNetworkResponse)
			{
				this._currentRequest = this._queue.Dequeue();
				this._bWorker.WorkerReportsProgress = true;
				this._bWorker.RunWorkerAsync(this._currentRequest.ProcedureParameters);
				// Set after RunWorkerAsync; the tick and the completion both run on the UI thread,
				// so the order holds.
				this._waitingForNetworkResponse = true;
			}
		}

		
		/// <summary>
		/// Manage the start event of the worker
		/// </summary>
		private void _bWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			//la procedure doit être immédiate pour ne pas empecher le timer d'envoyer
			//les messages MSTP en continu.
			//si la procédure n'est pas immédiate (Ex :multiple file read), le timer
			//n'envoie plus de données au controller

			//Execution of the procedure
			BackgroundWorker worker = sender as BackgroundWorker;
			this._performanceTimer.Start();
			// The procedure runs on the pool thread, and its boolean result is passed on to the
			// completion handler.
			e.Result = this._currentRequest.Procedure.Begin(worker,e);
		}
		

		void _bWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			 
			//mise a jour du temps d'execution
			this._performanceTimer.Stop();
			// The window keeps the last five durations: the oldest is dropped before the new one
			// is added.
			if (this._timeQueue.Count == this._maxTimeQueueLenght)
			{
				this._timeQueue.Dequeue();
			}
			this._timeQueue.Enqueue(this._performanceTimer.Duration);

			DoubleSumVisitor visitor = new DoubleSumVisitor();
			this._timeQueue.Accept(visitor);

			// Example: durations of 10, 20 and 30 give an average of 20. The count is at least 1
			// here, since a value was just enqueued.
			this._averageWorkerTime = visitor.Sum / this._timeQueue.Count;


			if (e.Error == null)
			{
				if (e.Cancelled == true)
				{
					//no data
					WorkerEventArgs cancelledArgs = new WorkerEventArgs(this._currentRequest.ProcedureType, ProcedureStatus.Cancelled, ProcedureResult.Unsuccess,this._currentRequest.ProcedureParameters);
					this.ResultEvent(this, cancelledArgs);
				}
				else
				{
					// When Cancel is true, reading Result would throw, so it is read only on the
					// branch that was not cancelled.
					if ((Boolean)e.Result == true)
					{
						//utilise pour les traitements au niveau de la DLL	
						WorkerEventArgs completedArgs = new WorkerEventArgs(this._currentRequest.ProcedureType, ProcedureStatus.Completed, ProcedureResult.Success,this._currentRequest.ProcedureParameters);
						this.ResultEvent(this, completedArgs);
					}
					else
					{

						//no data to deliver there is an error
						WorkerEventArgs errorArgs = new WorkerEventArgs(this._currentRequest.ProcedureType, ProcedureStatus.Completed, ProcedureResult.Unsuccess,this._currentRequest.ProcedureParameters);
						this.ResultEvent(this, errorArgs);
					}
				}
			}
			else
			{
				// A procedure that threw ends as one that failed.
				LogTracer.WriteException("Worker: " + this._currentRequest.ProcedureType, e.Error);
				this.ResultEvent(this, new WorkerEventArgs(this._currentRequest.ProcedureType, ProcedureStatus.Completed, ProcedureResult.Unsuccess, this._currentRequest.ProcedureParameters));
			}

			// Reset on every path so the tick can dispatch the next request.
			this._waitingForNetworkResponse = false;
		}



		void _bWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			//send value to DLL
			ProgressBarEventArgs pbea = new ProgressBarEventArgs(e.ProgressPercentage, e.UserState, this._currentRequest.ProcedureType);
			// Throws when ProgressBarEvent has no subscribers.
			this.ProgressBarEvent(this, pbea);
		}

		#endregion
	}
}
