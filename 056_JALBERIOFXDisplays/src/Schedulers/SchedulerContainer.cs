/*
 * Holds a set of application schedulers and three scheduler stream strings, and relays change
 * notices from its schedulers as a single ActiveSchedulersChanged event. Each scheduler added to
 * the set is subscribed through the set's Added event. The copy constructor subscribes by hand the
 * schedulers that are already in the copied set. Clone goes through that copy constructor, which
 * copies the stream strings and makes a shallow clone of the set.
 */
using System;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Utilities.Collections;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.Schedulers
{
   /// <summary>
   /// Represent a collection of application schedulers
   /// </summary>
   /// <see cref="IApplicationScheduler"/>
   [Serializable]
   class SchedulerContainer : ICompilableSchedulerContainer, System.ICloneable
   {
      /// <summary>
      /// Default constructor
      /// </summary>
      public SchedulerContainer()
      {
         _schedulers = new ObservableSet<IApplicationScheduler>();
         _schedulers.Added += new EventHandler<NotifyCollectionEventArgs>(Schedulers_Added);
      }

      /// <summary>
      /// Copy constructor
      /// </summary>
      private SchedulerContainer(SchedulerContainer original)
      {
         _onOffStream = original._onOffStream;
         _weekStream = original._weekStream;
         _calendarStream = original._calendarStream;
         _schedulers = original._schedulers.Clone(eCloningMode.Shallow);
         _schedulers.Added += new EventHandler<NotifyCollectionEventArgs>(Schedulers_Added);
         // The Added handler is attached only after the cloned set already holds its items, so the
         // existing schedulers are subscribed in this loop instead. Only items of type
         // ApplicationScheduler expose the change event.
         foreach (var existing in _schedulers)
         {
            ApplicationScheduler appScheduler = existing as ApplicationScheduler;
            if (appScheduler != null) appScheduler.ApplicationSchedulerChanged += new EventHandler(ApplicationSchedulerChanged);
         }
      }

      private ObservableSet<IApplicationScheduler> _schedulers;

      /// <summary>
      /// The collection of schedulers
      /// </summary>
      public ObservableSet<IApplicationScheduler> ApplicationSchedulers
      {
         get { return this._schedulers; }
         // Assigning a new set here attaches Schedulers_Added to it.
         set
         {
            this._schedulers = value;
            if (value != null) value.Added += new EventHandler<NotifyCollectionEventArgs>(Schedulers_Added);
         }
      }


      /// <summary>
      /// Count the active application schedulers
      /// </summary>
      public int CountActiveSchedulers()
      {
         // Walks the whole set on each call. For example, three schedulers with two of them active
         // give 2, and an empty set gives 0.
         int result = 0;
         foreach (var appScheduler in _schedulers)
         {
            if (appScheduler.IsActive) result++;
         }

         return result;
      }

      /// <summary>
      /// Return the application scheduler item based on its reference item and 
      /// value object type (SNVT). Null is returned if no scheduler is found
      /// </summary>
      public IApplicationScheduler GetScheduler(string schKey, int SNVT)
      {
         // A scheduler matches only when its key, read through IApplicationRelatedItem, equals
         // schKey and the numeric ID of its referenced item's type equals SNVT.
         return _schedulers.Find(delegate(IApplicationScheduler p) { return (p as IApplicationRelatedItem).ItemKey == schKey && p.ReferencedItem.Type.NumericID == SNVT; });
      }

      private string _onOffStream = "";
      public string OnOffSchedulerStream
      {
         get { return _onOffStream; }
         set { _onOffStream = value; }
      }

      private string _weekStream = "";
      public string WeekSchedulerStream
      {
         get { return _weekStream; }
         set { _weekStream = value; }
      }

      private string _calendarStream = "";
      public string CalendarSchedulerStream
      {
         get { return _calendarStream; }
         set { _calendarStream = value; }
      }

      internal void Schedulers_Added(object sender, NotifyCollectionEventArgs args)
      {
         // Runs for each item the set reports as added, and subscribes it so that its later
         // changes reach ActiveSchedulersChanged.
         ApplicationScheduler appScheduler = args.Item as ApplicationScheduler;
         appScheduler.ApplicationSchedulerChanged += new EventHandler(ApplicationSchedulerChanged);
      }

      internal void ApplicationSchedulerChanged(object sender, EventArgs e)
      {
         // Raising is skipped when nobody has subscribed. The container becomes the sender, but
         // the scheduler's event args are passed on unchanged.
         if (ActiveSchedulersChanged != null)
         {
            ActiveSchedulersChanged(this, e);
         }
      }

      public object Clone()
      {
         return new SchedulerContainer(this);
      }

      public event EventHandler ActiveSchedulersChanged;
   }
}
