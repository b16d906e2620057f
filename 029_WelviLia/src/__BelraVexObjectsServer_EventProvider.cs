namespace WelviLia
{
  using System;
  using System.Runtime.InteropServices;
  using System.Runtime.InteropServices.ComTypes;
  using System.Collections;
  
  internal sealed partial class __BelraVexObjectsServer_EventProvider : System.IDisposable, __BelraVexObjectsServer_Event
  {
    /// <summary>
    /// Provider for the server's outgoing event interface. Each add_ call advises its own sink on
    /// one shared connection point, and each remove_ call unadvises one sink. All add and remove
    /// methods lock on this instance, so they run one at a time. The container is cast in the
    /// constructor, but the connection point is looked up only on the first subscription.
    /// </summary>
    private System.Runtime.InteropServices.UCOMIConnectionPointContainer m_ConnectionPointContainer;
    /// <summary>
    /// Holds one sink per live subscription, across every event of the server, not per event. It is
    /// null until Init runs and is set back to null when the last sink is removed. The remove
    /// methods treat a null list as empty.
    /// </summary>
    private System.Collections.ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// Null means no subscription is live, and the next add_ call runs Init again. It stays
    /// non-null from Init until the last sink is removed.
    /// </summary>
    private System.Runtime.InteropServices.UCOMIConnectionPoint m_ConnectionPoint;

    // Helper function to initialize the connection point.
    private void Init()
    {
      // Find the connection point.
      System.Runtime.InteropServices.UCOMIConnectionPoint pConnectionPoint = null;
      // IID of the event interface the server fires through; it must match the server's interface
      // or the lookup below fails. Guid(byte[]) needs exactly 16 bytes and reads the first three
      // fields in little-endian order. So these bytes are not in the same order as the text form
      // of the GUID.
      System.Guid IID___BelraVexObjectsServer_Event = new System.Guid(new byte[] {
                                                                              (byte)236, (byte)243, (byte)0, (byte)46, 
                                                                              (byte)19, (byte)202, (byte)240, (byte)67, 
                                                                              (byte)177, (byte)42, (byte)75, (byte)59, 
                                                                              (byte)149, (byte)43, (byte)66, (byte)33});

      // A failing lookup throws here, because this interface turns failure HRESULTs into
      // exceptions. The fields below are then left untouched: m_ConnectionPoint stays null and the
      // next add_ call tries the lookup again.
      m_ConnectionPointContainer.FindConnectionPoint(ref IID___BelraVexObjectsServer_Event, out pConnectionPoint);
      m_ConnectionPoint = pConnectionPoint;

      // Created only after the lookup succeeds, so a failed Init leaves no list. Init replaces any
      // existing list, which is why it only runs while m_ConnectionPoint is null.
      m_aEventSinkHelpers = new System.Collections.ArrayList();
    }


    // Adds a delegate to the invocation for the "ScanErrorOnDevice" event.
    public void add_ScanErrorOnDevice(__BelraVexObjectsServer_ScanErrorOnDeviceEventHandler eventHandler)
    {
      // Locks on this instance, the same lock every add and remove method here takes. Enter sits
      // outside the try so that Exit only runs once the lock is actually held. Any other code that
      // locks on this provider object also blocks these calls.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        // Lazy setup: the connection point is fetched on the first subscription. It is fetched
        // again after the last removal has released it.
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        // Each subscription gets its own sink and its own Advise, so the server calls every sink
        // separately. The server may call the sink as soon as Advise returns, before its delegate
        // field is set on the next lines. If Advise throws, nothing is added to the list. Adding a
        // handler that is already attached advises a second sink, so that handler then runs twice
        // per event.
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        // The cookie identifies this one advise connection; the remove method hands it back to
        // Unadvise.
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ScanErrorOnDeviceDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ScanErrorOnDevice" event.
    public void remove_ScanErrorOnDevice(__BelraVexObjectsServer_ScanErrorOnDeviceEventHandler eventHandler)
    {
      // Removes at most one sink: the first whose ScanErrorOnDevice delegate equals the handler.
      System.Threading.Monitor.Enter(this);
      try
      {
        // Count is read before anything is removed, and it covers the sinks for all events
        // together. Example: with three sinks, one of which holds this handler, nCount is 3. One
        // sink is removed, two stay advised, and the connection point is kept.
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          // Sinks for other events leave this field null and are skipped. Delegate equality
          // compares target and method, so a new delegate built from the same method on the same
          // object still matches. A handler that was never added matches nothing, and the call
          // returns without effect.
          if (eventSinkHelper.m_ScanErrorOnDeviceDelegate != null && eventSinkHelper.m_ScanErrorOnDeviceDelegate.Equals(eventHandler))
          {
            // The list entry is removed before Unadvise. If Unadvise throws, the sink is already
            // out of the list and the exception leaves through the finally block.
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            // nCount was read before RemoveAt, so 1 here means the list is now empty. Example:
            // with one sink, nCount is 1, the list drops to 0 and the connection point is
            // released. With nCount 2, one sink remains and nothing is released.
            if (nCount == 1)
            {
              // Drops the runtime wrapper's reference to the connection point. The wrapper cannot
              // be used after this, which is why the field is cleared on the next line.
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              // Clearing both fields puts the provider back in its first state. The next add_ call
              // runs Init and fetches a new connection point and list.
              m_aEventSinkHelpers = null;
            }
            // Stops at the first match. RemoveAt has shifted the later items down, so nCount no
            // longer equals Count. If the same handler was added twice, one call removes only one
            // of its two sinks.
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "EndAsyncDownload" event.
    public void add_EndAsyncDownload(__BelraVexObjectsServer_EndAsyncDownloadEventHandler eventHandler)
    {
      // Same steps as add_ScanErrorOnDevice; the new sink carries only its EndAsyncDownload
      // delegate.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_EndAsyncDownloadDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "EndAsyncDownload" event.
    public void remove_EndAsyncDownload(__BelraVexObjectsServer_EndAsyncDownloadEventHandler eventHandler)
    {
      // Drops the first sink whose EndAsyncDownload delegate equals the handler; sinks for other
      // events keep running.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_EndAsyncDownloadDelegate != null && eventSinkHelper.m_EndAsyncDownloadDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "EndAsynchronousWriteFile" event.
    public void add_EndAsynchronousWriteFile(__BelraVexObjectsServer_EndAsynchronousWriteFileEventHandler eventHandler)
    {
      // Advises a fresh sink holding only the EndAsynchronousWriteFile delegate, even if this
      // handler is already attached.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_EndAsynchronousWriteFileDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "EndAsynchronousWriteFile" event.
    public void remove_EndAsynchronousWriteFile(__BelraVexObjectsServer_EndAsynchronousWriteFileEventHandler eventHandler)
    {
      // Removes one EndAsynchronousWriteFile subscription. The connection point is released only
      // when this was the last sink of any event.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_EndAsynchronousWriteFileDelegate != null && eventSinkHelper.m_EndAsynchronousWriteFileDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "EndAsynchronousReadFile" event.
    public void add_EndAsynchronousReadFile(__BelraVexObjectsServer_EndAsynchronousReadFileEventHandler eventHandler)
    {
      // Init runs here only when no sink of any event is live; otherwise the existing connection
      // point is reused.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_EndAsynchronousReadFileDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "EndAsynchronousReadFile" event.
    public void remove_EndAsynchronousReadFile(__BelraVexObjectsServer_EndAsynchronousReadFileEventHandler eventHandler)
    {
      // Matching uses delegate equality on the EndAsynchronousReadFile field, so an equal but
      // separately created delegate also matches.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_EndAsynchronousReadFileDelegate != null && eventSinkHelper.m_EndAsynchronousReadFileDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ConvertDatabase" event.
    public void add_ConvertDatabase(__BelraVexObjectsServer_ConvertDatabaseEventHandler eventHandler)
    {
      // One sink per call; the ConvertDatabase delegate is the only one set on it.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ConvertDatabaseDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ConvertDatabase" event.
    public void remove_ConvertDatabase(__BelraVexObjectsServer_ConvertDatabaseEventHandler eventHandler)
    {
      // A ConvertDatabase handler that was never added leaves the list and the connection point
      // untouched.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ConvertDatabaseDelegate != null && eventSinkHelper.m_ConvertDatabaseDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "DownloadDetailsEx" event.
    public void add_DownloadDetailsEx(__BelraVexObjectsServer_DownloadDetailsExEventHandler eventHandler)
    {
      // The lock covers Init, Advise and the list update, so two threads cannot both run Init for
      // the first subscription.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_DownloadDetailsExDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "DownloadDetailsEx" event.
    public void remove_DownloadDetailsEx(__BelraVexObjectsServer_DownloadDetailsExEventHandler eventHandler)
    {
      // Drops one DownloadDetailsEx sink; the matching DownloadDetails handlers live in separate
      // sinks and are not affected.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_DownloadDetailsExDelegate != null && eventSinkHelper.m_DownloadDetailsExDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "DownloadDetails" event.
    public void add_DownloadDetails(__BelraVexObjectsServer_DownloadDetailsEventHandler eventHandler)
    {
      // Adds a DownloadDetails subscription as its own advise connection with its own cookie.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_DownloadDetailsDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "DownloadDetails" event.
    public void remove_DownloadDetails(__BelraVexObjectsServer_DownloadDetailsEventHandler eventHandler)
    {
      // Removes the first sink whose DownloadDetails delegate equals the handler and gives its
      // cookie back to Unadvise.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_DownloadDetailsDelegate != null && eventSinkHelper.m_DownloadDetailsDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ScanIdle" event.
    public void add_ScanIdle(__BelraVexObjectsServer_ScanIdleEventHandler eventHandler)
    {
      // The ScanIdle sink joins the shared list, so it keeps the connection point alive for every
      // other event too.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ScanIdleDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ScanIdle" event.
    public void remove_ScanIdle(__BelraVexObjectsServer_ScanIdleEventHandler eventHandler)
    {
      // Removing the last ScanIdle handler keeps the connection point while a sink of any other
      // event is still in the list.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ScanIdleDelegate != null && eventSinkHelper.m_ScanIdleDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ScanAddingDevice" event.
    public void add_ScanAddingDevice(__BelraVexObjectsServer_ScanAddingDeviceEventHandler eventHandler)
    {
      // Advises a sink for ScanAddingDevice; if Advise throws, the lock is released and the list
      // is unchanged.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ScanAddingDeviceDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ScanAddingDevice" event.
    public void remove_ScanAddingDevice(__BelraVexObjectsServer_ScanAddingDeviceEventHandler eventHandler)
    {
      // Walks the shared list in insertion order, so the earliest matching ScanAddingDevice sink
      // is the one removed.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ScanAddingDeviceDelegate != null && eventSinkHelper.m_ScanAddingDeviceDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ScanSelectingDevices" event.
    public void add_ScanSelectingDevices(__BelraVexObjectsServer_ScanSelectingDevicesEventHandler eventHandler)
    {
      // Same pattern as the other add methods; only the ScanSelectingDevices field of the new sink
      // is set.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ScanSelectingDevicesDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ScanSelectingDevices" event.
    public void remove_ScanSelectingDevices(__BelraVexObjectsServer_ScanSelectingDevicesEventHandler eventHandler)
    {
      // Removes one ScanSelectingDevices subscription per call; a handler added twice needs two
      // calls.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ScanSelectingDevicesDelegate != null && eventSinkHelper.m_ScanSelectingDevicesDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ScanDeviceIgnore" event.
    public void add_ScanDeviceIgnore(__BelraVexObjectsServer_ScanDeviceIgnoreEventHandler eventHandler)
    {
      // Each call leads to one separate ScanDeviceIgnore callback from the server per event.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ScanDeviceIgnoreDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ScanDeviceIgnore" event.
    public void remove_ScanDeviceIgnore(__BelraVexObjectsServer_ScanDeviceIgnoreEventHandler eventHandler)
    {
      // A sink whose ScanDeviceIgnore field is null belongs to another event and is passed over.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ScanDeviceIgnoreDelegate != null && eventSinkHelper.m_ScanDeviceIgnoreDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "FileTransferWindowErrorsEx" event.
    public void add_FileTransferWindowErrorsEx(__BelraVexObjectsServer_FileTransferWindowErrorsExEventHandler eventHandler)
    {
      // Advises a sink for FileTransferWindowErrorsEx. The handler is stored after Advise, so an
      // event fired in between finds no delegate set.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_FileTransferWindowErrorsExDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "FileTransferWindowErrorsEx" event.
    public void remove_FileTransferWindowErrorsEx(__BelraVexObjectsServer_FileTransferWindowErrorsExEventHandler eventHandler)
    {
      // Only the FileTransferWindowErrorsEx field is compared; a sink for FileTransferWindowErrors
      // never matches here.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_FileTransferWindowErrorsExDelegate != null && eventSinkHelper.m_FileTransferWindowErrorsExDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "FileTransferWindowErrors" event.
    public void add_FileTransferWindowErrors(__BelraVexObjectsServer_FileTransferWindowErrorsEventHandler eventHandler)
    {
      // A fresh sink and cookie for FileTransferWindowErrors; nothing is shared with an Ex
      // subscription.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_FileTransferWindowErrorsDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "FileTransferWindowErrors" event.
    public void remove_FileTransferWindowErrors(__BelraVexObjectsServer_FileTransferWindowErrorsEventHandler eventHandler)
    {
      // Removes the first FileTransferWindowErrors sink that matches, then stops scanning.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_FileTransferWindowErrorsDelegate != null && eventSinkHelper.m_FileTransferWindowErrorsDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "FileTransferAdvancementEx" event.
    public void add_FileTransferAdvancementEx(__BelraVexObjectsServer_FileTransferAdvancementExEventHandler eventHandler)
    {
      // Subscribes FileTransferAdvancementEx through its own sink on the shared connection point.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_FileTransferAdvancementExDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "FileTransferAdvancementEx" event.
    public void remove_FileTransferAdvancementEx(__BelraVexObjectsServer_FileTransferAdvancementExEventHandler eventHandler)
    {
      // Releases the connection point only if this FileTransferAdvancementEx sink was the only
      // sink left in the list.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_FileTransferAdvancementExDelegate != null && eventSinkHelper.m_FileTransferAdvancementExDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "FileTransferAdvancement" event.
    public void add_FileTransferAdvancement(__BelraVexObjectsServer_FileTransferAdvancementEventHandler eventHandler)
    {
      // Runs Init first when the previous last removal cleared the connection point.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_FileTransferAdvancementDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "FileTransferAdvancement" event.
    public void remove_FileTransferAdvancement(__BelraVexObjectsServer_FileTransferAdvancementEventHandler eventHandler)
    {
      // With no matching FileTransferAdvancement sink, the loop runs to the end and nothing is
      // unadvised.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_FileTransferAdvancementDelegate != null && eventSinkHelper.m_FileTransferAdvancementDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ChangeNeuronId" event.
    public void add_ChangeNeuronId(__BelraVexObjectsServer_ChangeNeuronIdEventHandler eventHandler)
    {
      // Adds a ChangeNeuronId sink; the cookie is stored on the sink before the sink goes into the
      // list.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ChangeNeuronIdDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ChangeNeuronId" event.
    public void remove_ChangeNeuronId(__BelraVexObjectsServer_ChangeNeuronIdEventHandler eventHandler)
    {
      // Removes one ChangeNeuronId sink and unadvises it by its stored cookie.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ChangeNeuronIdDelegate != null && eventSinkHelper.m_ChangeNeuronIdDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ReceiveMessage" event.
    public void add_ReceiveMessage(__BelraVexObjectsServer_ReceiveMessageEventHandler eventHandler)
    {
      // One advise per ReceiveMessage handler, so each handler is called through its own sink.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ReceiveMessageDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ReceiveMessage" event.
    public void remove_ReceiveMessage(__BelraVexObjectsServer_ReceiveMessageEventHandler eventHandler)
    {
      // A ReceiveMessage handler compared by Equals; a multicast delegate only matches an equal
      // invocation list.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ReceiveMessageDelegate != null && eventSinkHelper.m_ReceiveMessageDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "FetchValue" event.
    public void add_FetchValue(__BelraVexObjectsServer_FetchValueEventHandler eventHandler)
    {
      // Adds a FetchValue sink under the shared lock, so it cannot interleave with a removal on
      // another thread.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_FetchValueDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "FetchValue" event.
    public void remove_FetchValue(__BelraVexObjectsServer_FetchValueEventHandler eventHandler)
    {
      // Stops after the first FetchValue match, because later indices have shifted after RemoveAt.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_FetchValueDelegate != null && eventSinkHelper.m_FetchValueDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "DSItem" event.
    public void add_DSItem(__BelraVexObjectsServer_DSItemEventHandler eventHandler)
    {
      // The DSItem sink is appended at the end of the shared list.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_DSItemDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "DSItem" event.
    public void remove_DSItem(__BelraVexObjectsServer_DSItemEventHandler eventHandler)
    {
      // Drops one DSItem subscription; sinks of other events in the list keep their positions
      // relative to each other.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_DSItemDelegate != null && eventSinkHelper.m_DSItemDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "DSNvValue" event.
    public void add_DSNvValue(__BelraVexObjectsServer_DSNvValueEventHandler eventHandler)
    {
      // Subscribes DSNvValue with a new sink, even when an equal handler is already attached.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_DSNvValueDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "DSNvValue" event.
    public void remove_DSNvValue(__BelraVexObjectsServer_DSNvValueEventHandler eventHandler)
    {
      // Removing a DSNvValue sink when it is the only one releases the connection point and clears
      // the list.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_DSNvValueDelegate != null && eventSinkHelper.m_DSNvValueDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "DSDeviceValue" event.
    public void add_DSDeviceValue(__BelraVexObjectsServer_DSDeviceValueEventHandler eventHandler)
    {
      // Same steps as the other add methods, for DSDeviceValue.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_DSDeviceValueDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "DSDeviceValue" event.
    public void remove_DSDeviceValue(__BelraVexObjectsServer_DSDeviceValueEventHandler eventHandler)
    {
      // Removes the first DSDeviceValue sink whose delegate equals the handler.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_DSDeviceValueDelegate != null && eventSinkHelper.m_DSDeviceValueDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ChangeAttachment" event.
    public void add_ChangeAttachment(__BelraVexObjectsServer_ChangeAttachmentEventHandler eventHandler)
    {
      // A ChangeAttachment sink receives calls from the server as soon as Advise returns.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ChangeAttachmentDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ChangeAttachment" event.
    public void remove_ChangeAttachment(__BelraVexObjectsServer_ChangeAttachmentEventHandler eventHandler)
    {
      // Only a sink with a non-null ChangeAttachment field can match.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ChangeAttachmentDelegate != null && eventSinkHelper.m_ChangeAttachmentDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "AdvancementEx" event.
    public void add_AdvancementEx(__BelraVexObjectsServer_AdvancementExEventHandler eventHandler)
    {
      // Subscribes AdvancementEx through its own advise connection; Advancement handlers are not
      // affected.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_AdvancementExDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "AdvancementEx" event.
    public void remove_AdvancementEx(__BelraVexObjectsServer_AdvancementExEventHandler eventHandler)
    {
      // Drops one AdvancementEx sink; Advancement sinks are compared on a different field and stay
      // advised.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_AdvancementExDelegate != null && eventSinkHelper.m_AdvancementExDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "Advancement" event.
    public void add_Advancement(__BelraVexObjectsServer_AdvancementEventHandler eventHandler)
    {
      // Adds an Advancement sink to the shared list.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_AdvancementDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "Advancement" event.
    public void remove_Advancement(__BelraVexObjectsServer_AdvancementEventHandler eventHandler)
    {
      // Removes one Advancement subscription. With nCount 1 the list becomes empty and the
      // connection point is released.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_AdvancementDelegate != null && eventSinkHelper.m_AdvancementDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ServicePin" event.
    public void add_ServicePin(__BelraVexObjectsServer_ServicePinEventHandler eventHandler)
    {
      // Advises a ServicePin sink; the lock is held from Init to the list update.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ServicePinDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ServicePin" event.
    public void remove_ServicePin(__BelraVexObjectsServer_ServicePinEventHandler eventHandler)
    {
      // A ServicePin handler that was never added leaves everything as it is.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ServicePinDelegate != null && eventSinkHelper.m_ServicePinDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "DeviceChangePlace" event.
    public void add_DeviceChangePlace(__BelraVexObjectsServer_DeviceChangePlaceEventHandler eventHandler)
    {
      // Each DeviceChangePlace handler gets its own sink and cookie.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_DeviceChangePlaceDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "DeviceChangePlace" event.
    public void remove_DeviceChangePlace(__BelraVexObjectsServer_DeviceChangePlaceEventHandler eventHandler)
    {
      // Unadvises the first DeviceChangePlace sink that matches and leaves any duplicates advised.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_DeviceChangePlaceDelegate != null && eventSinkHelper.m_DeviceChangePlaceDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "MacroError" event.
    public void add_MacroError(__BelraVexObjectsServer_MacroErrorEventHandler eventHandler)
    {
      // Subscribes MacroError via a new sink; if FindConnectionPoint fails in Init, the exception
      // leaves this call and nothing is added.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_MacroErrorDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "MacroError" event.
    public void remove_MacroError(__BelraVexObjectsServer_MacroErrorEventHandler eventHandler)
    {
      // Removes one MacroError sink; MacroTrace sinks are separate and stay advised.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_MacroErrorDelegate != null && eventSinkHelper.m_MacroErrorDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "MacroTrace" event.
    public void add_MacroTrace(__BelraVexObjectsServer_MacroTraceEventHandler eventHandler)
    {
      // Adds a MacroTrace sink on the shared connection point.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_MacroTraceDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "MacroTrace" event.
    public void remove_MacroTrace(__BelraVexObjectsServer_MacroTraceEventHandler eventHandler)
    {
      // Only the MacroTrace field is compared; the loop ends at the first match.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_MacroTraceDelegate != null && eventSinkHelper.m_MacroTraceDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ConnectionObjects" event.
    public void add_ConnectionObjects(__BelraVexObjectsServer_ConnectionObjectsEventHandler eventHandler)
    {
      // A ConnectionObjects sink is advised and then kept in the list until its remove call.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ConnectionObjectsDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ConnectionObjects" event.
    public void remove_ConnectionObjects(__BelraVexObjectsServer_ConnectionObjectsEventHandler eventHandler)
    {
      // Removes one ConnectionObjects subscription and unadvises it by its cookie.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ConnectionObjectsDelegate != null && eventSinkHelper.m_ConnectionObjectsDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ChangeNvTypeOfConnection" event.
    public void add_ChangeNvTypeOfConnection(__BelraVexObjectsServer_ChangeNvTypeOfConnectionEventHandler eventHandler)
    {
      // Subscribes ChangeNvTypeOfConnection with its own sink.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ChangeNvTypeOfConnectionDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ChangeNvTypeOfConnection" event.
    public void remove_ChangeNvTypeOfConnection(__BelraVexObjectsServer_ChangeNvTypeOfConnectionEventHandler eventHandler)
    {
      // Drops the first ChangeNvTypeOfConnection sink that matches; the rest of the list is kept.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ChangeNvTypeOfConnectionDelegate != null && eventSinkHelper.m_ChangeNvTypeOfConnectionDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "ChangeName" event.
    public void add_ChangeName(__BelraVexObjectsServer_ChangeNameEventHandler eventHandler)
    {
      // Adds a ChangeName sink; handlers added twice are called twice.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_ChangeNameDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "ChangeName" event.
    public void remove_ChangeName(__BelraVexObjectsServer_ChangeNameEventHandler eventHandler)
    {
      // One ChangeName sink is removed per call; the connection point is released only if it was
      // the last sink.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_ChangeNameDelegate != null && eventSinkHelper.m_ChangeNameDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "Idle" event.
    public void add_Idle(__BelraVexObjectsServer_IdleEventHandler eventHandler)
    {
      // Subscribes Idle with a new sink; ScanIdle subscriptions use a different field and sink.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_IdleDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "Idle" event.
    public void remove_Idle(__BelraVexObjectsServer_IdleEventHandler eventHandler)
    {
      // Only the Idle field is compared, so ScanIdle sinks never match here.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_IdleDelegate != null && eventSinkHelper.m_IdleDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "deviceState" event.
    public void add_deviceState(__BelraVexObjectsServer_deviceStateEventHandler eventHandler)
    {
      // Same steps as the other add methods, for deviceState.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_deviceStateDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "deviceState" event.
    public void remove_deviceState(__BelraVexObjectsServer_deviceStateEventHandler eventHandler)
    {
      // Removes the first deviceState sink whose delegate equals the handler.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_deviceStateDelegate != null && eventSinkHelper.m_deviceStateDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "RemoveDiscoveredDevice" event.
    public void add_RemoveDiscoveredDevice(__BelraVexObjectsServer_RemoveDiscoveredDeviceEventHandler eventHandler)
    {
      // Advises a RemoveDiscoveredDevice sink on the shared connection point.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_RemoveDiscoveredDeviceDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "RemoveDiscoveredDevice" event.
    public void remove_RemoveDiscoveredDevice(__BelraVexObjectsServer_RemoveDiscoveredDeviceEventHandler eventHandler)
    {
      // Drops one RemoveDiscoveredDevice sink; AddDiscoveredDevice sinks are not touched.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_RemoveDiscoveredDeviceDelegate != null && eventSinkHelper.m_RemoveDiscoveredDeviceDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "RemovedObject" event.
    public void add_RemovedObject(__BelraVexObjectsServer_RemovedObjectEventHandler eventHandler)
    {
      // Each RemovedObject handler is advised separately and is called once per event for each
      // time it was added.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_RemovedObjectDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "RemovedObject" event.
    public void remove_RemovedObject(__BelraVexObjectsServer_RemovedObjectEventHandler eventHandler)
    {
      // Removes one RemovedObject subscription and stops scanning.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_RemovedObjectDelegate != null && eventSinkHelper.m_RemovedObjectDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "AddDiscoveredDeviceEx" event.
    public void add_AddDiscoveredDeviceEx(__BelraVexObjectsServer_AddDiscoveredDeviceExEventHandler eventHandler)
    {
      // Subscribes AddDiscoveredDeviceEx through a new sink.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_AddDiscoveredDeviceExDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "AddDiscoveredDeviceEx" event.
    public void remove_AddDiscoveredDeviceEx(__BelraVexObjectsServer_AddDiscoveredDeviceExEventHandler eventHandler)
    {
      // Only the AddDiscoveredDeviceEx field is matched; AddDiscoveredDevice sinks are skipped.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_AddDiscoveredDeviceExDelegate != null && eventSinkHelper.m_AddDiscoveredDeviceExDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "AddDiscoveredDevice" event.
    public void add_AddDiscoveredDevice(__BelraVexObjectsServer_AddDiscoveredDeviceEventHandler eventHandler)
    {
      // Adds an AddDiscoveredDevice sink to the shared list.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_AddDiscoveredDeviceDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "AddDiscoveredDevice" event.
    public void remove_AddDiscoveredDevice(__BelraVexObjectsServer_AddDiscoveredDeviceEventHandler eventHandler)
    {
      // Removes the first AddDiscoveredDevice sink that matches; this may be the last sink, in
      // which case the connection point is released.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_AddDiscoveredDeviceDelegate != null && eventSinkHelper.m_AddDiscoveredDeviceDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Adds a delegate to the invocation for the "AddObject" event.
    public void add_AddObject(__BelraVexObjectsServer_AddObjectEventHandler eventHandler)
    {
      // Subscribes AddObject with its own sink and cookie.
      System.Threading.Monitor.Enter(this);
      try
      {
        int cookie;
        if (m_ConnectionPoint == null)
          Init();

        // Create the delegate helper and connect it to the sink.
        __BelraVexObjectsServer_SinkHelper eventSinkHelper = new __BelraVexObjectsServer_SinkHelper();
        m_ConnectionPoint.Advise(eventSinkHelper, out cookie);
        eventSinkHelper.m_dwCookie = cookie;
        eventSinkHelper.m_AddObjectDelegate = eventHandler;

        // Add the delegates holder to the list.
        m_aEventSinkHelpers.Add(eventSinkHelper);
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Removes a delegate from the invocation for the "AddObject" event.
    public void remove_AddObject(__BelraVexObjectsServer_AddObjectEventHandler eventHandler)
    {
      // Drops one AddObject sink. If it was the only sink left, the provider returns to its first
      // state.
      System.Threading.Monitor.Enter(this);
      try
      {
        int nCount = m_aEventSinkHelpers == null ? 0 : m_aEventSinkHelpers.Count;
        for (int i = 0; i < nCount; i++)
        {
          __BelraVexObjectsServer_SinkHelper eventSinkHelper = (__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i];
          if (eventSinkHelper.m_AddObjectDelegate != null && eventSinkHelper.m_AddObjectDelegate.Equals(eventHandler))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
            if (nCount == 1)
            {
              System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }


    // Constructor
    public __BelraVexObjectsServer_EventProvider(object container)
    {
      // Casts the container to the connection-point container interface. For a runtime wrapper
      // this queries the COM object and throws InvalidCastException if the interface is not
      // supported. No connection point is looked up here.
      m_ConnectionPointContainer = (System.Runtime.InteropServices.UCOMIConnectionPointContainer)container;
    }


    #region IDisposable Members

    // Unadvises every live sink and releases the connection point.
    private void ReleaseSinks()
    {
      System.Threading.Monitor.Enter(this);
      try
      {
        if (m_ConnectionPoint != null)
        {
          for (int i = 0; i < m_aEventSinkHelpers.Count; i++)
            m_ConnectionPoint.Unadvise(((__BelraVexObjectsServer_SinkHelper)m_aEventSinkHelpers[i]).m_dwCookie);
          System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
          m_ConnectionPoint = null;
          m_aEventSinkHelpers = null;
        }
      }
      finally
      {
        System.Threading.Monitor.Exit(this);
      }
    }

    public void Dispose()
    {
      ReleaseSinks();
      // After Dispose has run, the garbage collector no longer calls this object's finalizer.
      System.GC.SuppressFinalize(this);
    }

    #endregion

  }

}
