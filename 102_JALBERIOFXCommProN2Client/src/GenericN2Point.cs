/*
 * Base class for N2 points that turns a point's read, poll, write, override and release actions
 * into queued worker requests and folds the device's replies back into the point's state. Each
 * Create...Request method picks the first matching procedure from _proceduresList, wires its reply
 * events to this point, stores it in _currentProcedure and wraps it with the timeout and retry
 * count. A data reply goes through _currentProcedure_DataReceivedEvent, which decodes the status
 * byte into the reliable and overridden flags, keeps KEY_POINT_RELEASE in _supportedOperations in
 * step with the override state, and hands the reply to _Notify2Update. _Notify2Update converts the
 * received value to the point's own type and raises OperationStatusChangedEvent only when the
 * value, status or validity changed. A device-offline reply marks the value invalid and raises
 * NetworkStatusChangedEvent instead.
 */
using System;
using System.Drawing;
using System.Xml.Schema;
using ZetaCompressionLibrary;
using System.Security.Cryptography;
using System.Collections.Generic;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;

using JALBERIO.FX.Common;

using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.WatchedItems;

namespace JALBERIO.FXCommProN2.Client
{
  delegate void OperationValueStatusHandler(object sender, OperationStatusAndValueEventArgs oeva);

  delegate void SkinExceptionEventHandler(object sender, string strExceptionEvent);

  /// <summary>
  /// Points order by numeric object number through CompareTo. Dispose only sets a flag, after which
  /// every Create...Request method throws ObjectDisposedException.
  /// </summary>
  internal abstract class GenericN2Point : PollableN2Point, ICommProN2Point, ICommProN2Item, IComparable, IDisposable
  {
    /// <summary>
    /// Base unit for SetNetworkParameters, which scales it by a multiplier; a multiplier of 5 gives
    /// 1500 ms.
    /// </summary>
    protected const int OPERATION_TIMEOUT = 300;   // in milliseconds
    protected const int OPERATION_NUMBER_OF_RETRIES = 3;
    protected const int SLAVE_TIMEOUT_MULTIPLIER = 5;

    // Official parameters of the N2Point Item API
    protected eDirection                   _direction;
    protected ePermanence                  _permanence;

    // Watched Items Provider Assigned Data
    protected string                       _deviceName;
    protected string                       _deviceAddress;
    protected string                       _regionIndex;
    /// <summary>
    /// Kept as text; ObjectNumber and CompareTo parse it on each call.
    /// </summary>
    protected string                       _objectNumber;
    protected string                       _uomLabel;

    // ShortName & LongName points
    protected string                       _shortName;
    protected string                       _longName;

    // Reference to internal providers
    protected ICommProN2ValueProvider      _valueProvider;

    // Status of the channel
    protected byte                         _status;
    
    // Same fields than Fieldbus points
    protected INetworkItem                 _item;
    /// <summary>
    /// The point's own type. _Notify2Update converts every received value into this type before
    /// storing it.
    /// </summary>
    protected IType                        _type;
    protected IValue                       _value;
    protected bool                         _isOverridden;
    /// <summary>
    /// Set from bit 0 of each reply's status byte by _ParseStatus.
    /// </summary>
    protected bool                         _isReliable;

    // Keeps all eOperations that this channel supports
    protected List<eKeyPointOperation>     _supportedOperations;

    /// <summary>
    /// Made false by a device-offline reply and true by each poll or read reply.
    /// </summary>
    protected bool                         _IsValueValid;

    /// <summary>
    /// Neither this list nor _supportedOperations is created in the code here, so both must exist
    /// before any Add...Functionality call or request is made.
    /// </summary>
    protected List<IProcedure>             _proceduresList;

    // Reference to the current procedure being executed
    protected IProcedure                   _currentProcedure;

    // measure system
    protected eMeasureSystem               _measureSystem;
    /// <summary>
    /// Stays 0 until SetNetworkParameters is called, and that 0 is what the requests carry until
    /// then.
    /// </summary>
    protected int                          _timeout;
    protected int                          _retries;
    protected bool                         _disposed;
    /// <summary>
    /// Validity as it stood before the latest poll or read reply. _Notify2Update compares it with
    /// _IsValueValid, so a return from invalid to valid raises the event even if the value is
    /// unchanged.
    /// </summary>
    protected bool                         _OldIsValueValid;
    /// <summary>
    /// Forces the first successful _Notify2Update to store its value and raise the event, whatever
    /// the earlier state.
    /// </summary>
    protected bool                         _isInitializing;
    protected bool                         _isAttached;
    protected eWatchVisualization          _watchVisualization;

    // Delegates de los eventos publicos
    protected NetworkStatusHandler         _networkStatusChangedEvent;
    protected OperationStatusHandler       _operationStatusChangedEvent;
    protected SkinEventHandler             _skinEvent;
    protected SkinEventHandler             _skinExceptionEvent;

    // Default constructor
    public GenericN2Point()
    {
      _Init();
    }

    public GenericN2Point(double pollingRate)
      : base(pollingRate)
    {
      _Init();
    }

    private void _Init()
    {
      // A new point starts invalid, not overridden and treated as reliable until the first reply's
      // status byte is parsed.
      _isOverridden = _OldIsValueValid = _IsValueValid = false;
      _isReliable = _isInitializing = true;
      _isAttached = false;
      // Starting status compared by _Notify2Update against the first received status.
      // _isInitializing already forces that first update, so this value only matters after
      // initialization.
      _status = (byte)0x01;
      _measureSystem = default(eMeasureSystem);
    }

    // Prototipos de Delegate para Mecanismo Evento-Suscriptor
    public event NetworkStatusHandler NetworkStatusChangedEvent
    {
      // The explicit accessors combine handlers into protected backing delegates, so this class
      // and derived classes can invoke them directly. Add and remove take no lock.
      add
      {
        _networkStatusChangedEvent += value;
      }
      remove
      {
        _networkStatusChangedEvent -= value;
      }
    }

    public event OperationStatusHandler OperationStatusChangedEvent
    {
      add
      {
        _operationStatusChangedEvent += value;
      }
      remove
      {
        _operationStatusChangedEvent -= value;
      }
    }

    public event SkinEventHandler SkinEvent
    {
      add
      {
        _skinEvent += value;
      }
      remove
      {
        _skinEvent -= value;
      }
    }

    public event SkinEventHandler SkinExceptionEvent
    {
      add
      {
        _skinExceptionEvent += value;
      }
      remove
      {
        _skinExceptionEvent -= value;
      }
    }

    //
    // Implementation of public interfaces
    //

    #region N2 Network Item estandar

    public IN2Region Region
    {
      get
      {
        // Always null for these points.
        return null;
      }
    }

    public bool IsReliable
    {
      get
      {
        return _isReliable;
      }
    }

    public bool IsOverridden
    {
      get
      {
        return _isOverridden;
      }
    }

    #endregion

    #region IN2Item Interface 

    public string DeviceName
    {
      get
      {
        return _deviceName;
      }
      set
      {
        _deviceName = value;
      }
    }

    public string DeviceAddress
    {
      get
      {
        return _deviceAddress;
      }
    }

    public string RegionIndex
    {
      get
      {
        return _regionIndex;
      }
    }

    public ushort ObjectNumber
    {
      get
      {
        // A null _objectNumber gives 0. Text that is not a number throws FormatException, and a
        // number outside 0 to 65535 throws OverflowException.
        return Convert.ToUInt16(_objectNumber);
      }
    }

    public INetworkItem Item
    {
      get
      {
        return _item;
      }
    }

    public IType Type
    {
      get
      {
        return _type;
      }
    }

    public IValue Value
    {
      get
      {
        return (IValue)_value;
      }
    }

    public eDirection Direction
    {
      get
      {
        return _direction;
      }
    }

    public ePermanence Permanence
    {
      get
      {
        return _permanence;
      }
    }

    public string UoMLabel
    {
      get
      {
        return _uomLabel;
      }
    }

    public bool IsPRNPoint
    {
      get
      {
        // Also true for any class derived from PRNPoint.
        return this is PRNPoint;
      }
    }

    public eWatchVisualization WatchVisualization
    {
      get
      {
        return _watchVisualization;
      }
      set
      {
          _watchVisualization = value;
      }
    }
    
    #endregion

    #region IN2KeyPoint Interface

    public string ShortName
    {
      get
      {
        return _shortName;
      }
    }

    public string LongName
    {
      get
      {
        return _longName;
      }
    }

    public int Timeout
    {
      get
      {
        return _timeout;
      }
    }

    public int NumberOfRetries
    {
      get
      {
        return _retries;
      }
    }

    public List<eKeyPointOperation> SupportedOperations
    {
      get
      {
        return _supportedOperations;
      }
    }
    #endregion

    #region IN2KeyPoint Interface

    public void SetNetworkParameters(int TimeoutMultiplier, int NumberOfRetries)
    {
      // The effective timeout is the 300 ms base times the multiplier. For example, a multiplier
      // of 2 with 3 retries gives requests 600 ms and 3 retries.
      _timeout = OPERATION_TIMEOUT * TimeoutMultiplier;
      _retries = NumberOfRetries;
    }

    public void SetPollingRate(double PollingRate)
    {
      // Forwards to the PollingRate property inherited from PollableN2Point.
      this.PollingRate = PollingRate;
    }

    public bool IsValueValid
    {
      get 
      {
        return _IsValueValid; 
      }
      set 
      {
        _IsValueValid = value; 
      }
    }

    #endregion

    #region Internal to Server

    // measure system
    internal void SetMeasurementSystem(eMeasureSystem MS)
    {
      _measureSystem = MS;
    }

    internal List<IProcedure> ProceduresList
    {
      get
      {
        return _proceduresList;
      }
    }

    internal ICommProN2ValueProvider ValueProvider
    {
      get
      {
        return _valueProvider;
      }
    }

    public bool IsAttached
    {
      get
      {
        return _isAttached;
      }
      set
      {
        _isAttached = value;
      }
    }
    #endregion

    #region Point requests

    /// <summary>
    /// Builds a polling request, or returns null when no read procedure has been added. The point
    /// itself travels in the parameters so the procedure can address it.
    /// </summary>
    internal WorkerRequest CreatePointPollingRequest(int priority)
    {
      if (_disposed == true)
        throw new ObjectDisposedException("N2Point.Polling");

      // Polling reuses the same read procedure as CreateReadPointRequest. Only the ProcedureType
      // differs, and it steers the reply handling.
      _currentProcedure = GetPointPollingProcedure();
      if (_currentProcedure != null)
      {
        // The same procedure instance is reused for every request. Removing the handlers before
        // adding them keeps exactly one subscription; without this, every request would add
        // another handler and each reply would be processed several times.
        _currentProcedure.DataReceivedEvent -= _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent -= _currentProcedure_DeviceOfflineEvent;
        _currentProcedure.DataReceivedEvent += _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;
        return new WorkerRequest(_currentProcedure, ProcedureType.PointPolling, 
          new PointProcedureParams(this, _timeout, _retries), priority);
      }
      return null;
    }

    internal WorkerRequest CreateReadPointRequest(int priority)
    {
      if (_disposed == true)
        throw new ObjectDisposedException("N2Point.Read");

      // Same flow as polling, tagged as a read so the reply is dispatched under PointRead.
      _currentProcedure = GetPointReadProcedure();
      if (_currentProcedure != null)
      {
        _currentProcedure.DataReceivedEvent -= _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent -= _currentProcedure_DeviceOfflineEvent;
        _currentProcedure.DataReceivedEvent += _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;
        return new WorkerRequest(_currentProcedure, ProcedureType.PointRead, 
          new PointProcedureParams(this, _timeout, _retries), priority);
      }
      return null;
    }

    internal WorkerRequest CreateWritePointRequest(int priority, IValue NewValue)
    {
      if (_disposed == true)
        throw new ObjectDisposedException("N2Point.Write");

      // Returns null when AddWritePointFunctionality was never called.
      _currentProcedure = GetPointWriteProcedure();
      if (_currentProcedure != null)
      {
        _currentProcedure.DataReceivedEvent -= _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent -= _currentProcedure_DeviceOfflineEvent;
        _currentProcedure.DataReceivedEvent += _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;

        // The new value is stamped with the point's measure system before it is sent. For a
        // non-numeric value the as-cast yields null, the exception is swallowed, and the value is
        // sent as given.
        try
        {
          (NewValue as INumericValue).System = this._measureSystem;
        }
        catch
        {}
        return new WorkerRequest(_currentProcedure, ProcedureType.PointWrite, 
          new PointWithValueProcedureParams(this, _timeout, _retries, NewValue), priority);
      }
      return null;
    }

    internal WorkerRequest CreateOverridePointRequest(int priority, IValue NewValue)
    {
      if (_disposed == true)
        throw new ObjectDisposedException("N2Point.Override");

      // Returns null when AddOverridePointFunctionality was never called.
      _currentProcedure = GetPointOverrideProcedure();
      if (_currentProcedure != null)
      {
        _currentProcedure.DataReceivedEvent -= _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent -= _currentProcedure_DeviceOfflineEvent;
        _currentProcedure.DataReceivedEvent += _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;
        // Same measure-system stamping as the write path, with the same silent pass-through for
        // non-numeric values.
        try
        {
          (NewValue as INumericValue).System = this._measureSystem;
        }
        catch
        { }
        return new WorkerRequest(_currentProcedure, ProcedureType.PointOverride, 
          new PointWithValueProcedureParams(this, _timeout, _retries, NewValue), priority);
      }
      return null;
    }

    internal WorkerRequest CreateReleasePointRequest(int priority)
    {
      if (_disposed == true)
        throw new ObjectDisposedException("N2Point.Release");
        
      // Returns null when AddReleasePointFunctionality was never called.
      _currentProcedure = GetPointReleaseProcedure();
      if (_currentProcedure != null)
      {
        _currentProcedure.DataReceivedEvent -= _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent -= _currentProcedure_DeviceOfflineEvent;
        _currentProcedure.DataReceivedEvent += _currentProcedure_DataReceivedEvent;
        _currentProcedure.DeviceOfflineEvent += _currentProcedure_DeviceOfflineEvent;
        return new WorkerRequest(_currentProcedure, ProcedureType.PointRelease, 
          new PointProcedureParams(this, _timeout, _retries), priority);
      }
      return null;
    }

    #endregion
    
    protected IPointReadProcedure GetPointPollingProcedure()
    {
      // Returns the first IPointReadProcedure in list order, so if several were added, only the
      // earliest is ever used.
      foreach (IProcedure prcdr in _proceduresList)
      {
        if (prcdr is IPointReadProcedure)
          return prcdr as IPointReadProcedure;
      }
      return null;
    }

    /// <summary>
    /// Same search as GetPointPollingProcedure; polling and reading share one procedure.
    /// </summary>
    protected IPointReadProcedure GetPointReadProcedure()
    {
      foreach (IProcedure prcdr in _proceduresList)
      {
        if (prcdr is IPointReadProcedure)
          return prcdr as IPointReadProcedure;
      }
      return null;
    }

    protected IPointWriteProcedure GetPointWriteProcedure()
    {
      foreach (IProcedure prcdr in _proceduresList)
      {
        if (prcdr is IPointWriteProcedure)
          return prcdr as IPointWriteProcedure;
      }
      return null;
    }

    protected IPointOverrideProcedure GetPointOverrideProcedure()
    {
      foreach (IProcedure prcdr in _proceduresList)
      {
        if (prcdr is IPointOverrideProcedure)
          return prcdr as IPointOverrideProcedure;
      }
      return null;
    }

    protected IPointReleaseProcedure GetPointReleaseProcedure()
    {
      foreach (IProcedure prcdr in _proceduresList)
      {
        if (prcdr is IPointReleaseProcedure)
          return prcdr as IPointReleaseProcedure;
      }
      return null;
    }

    #region Internal "Operations"

    /// <summary>
    /// Unlike the other Add methods, read adds no entry to _supportedOperations, only the
    /// procedure.
    /// </summary>
    protected void AddReadPointFunctionality()
    {
      IPointReadProcedure prcdr = new PointReadProcedure();
      _proceduresList.Add(prcdr);
    }

    protected void AddWritePointFunctionality()
    {
      IPointWriteProcedure prcdr = new PointWriteProcedure();
      _proceduresList.Add(prcdr);
      _supportedOperations.Add(eKeyPointOperation.KEY_POINT_WRITE);
    }

    protected void AddOverridePointFunctionality()
    {
      IPointOverrideProcedure prcdr = new PointOverrideProcedure();
      _proceduresList.Add(prcdr);
      _supportedOperations.Add(eKeyPointOperation.KEY_POINT_OVERRIDE);
    }

    protected void AddReleasePointFunctionality()
    {
      IPointReleaseProcedure prcdr = new PointReleaseProcedure();
      _proceduresList.Add(prcdr);
      // Release is offered from the start. _DisableRelease drops it after a release reply, and
      // _EnableRelease restores it on an override reply or on a poll or read that reports the
      // point overridden.
      _supportedOperations.Add(eKeyPointOperation.KEY_POINT_RELEASE);
    }

    #endregion

    #region Point Procedures Delegates

    /// <summary>
    /// Runs for every data reply of the procedure this point subscribed to, dispatching on the
    /// operation type carried in the args.
    /// </summary>
    protected void _currentProcedure_DataReceivedEvent(object sender, OperationEventArgs oea)
    {
      switch (oea.OperationType)
      {
        case ProcedureType.PointPolling:
        case ProcedureType.PointRead:
          // These branches expect OperationStatusAndValueEventArgs, whose status byte is decoded
          // before anything else uses the flags.
          _ParseStatus((byte)((oea as OperationStatusAndValueEventArgs).OperationStatus));
          // Release becomes available whenever the device reports the point overridden, even if
          // the override came from elsewhere.
          if (_isOverridden)
          {
            _EnableRelease();
          }
          // The old validity is saved before it is set to true, so _Notify2Update can detect the
          // change from invalid to valid.
          _OldIsValueValid = this._IsValueValid;
          _IsValueValid = true;
          _Notify2Update(oea as OperationEventArgs);
          break;
        // A write reply updates the flags and value but leaves validity and release support as
        // they were.
        case ProcedureType.PointWrite:
          _ParseStatus((byte)((oea as OperationStatusAndValueEventArgs).OperationStatus));
            _Notify2Update(oea as OperationEventArgs);
          break;
        case ProcedureType.PointOverride:
          _ParseStatus((byte)((oea as OperationStatusAndValueEventArgs).OperationStatus));
          _EnableRelease();
          _Notify2Update(oea as OperationEventArgs);
          break;
        case ProcedureType.PointRelease:
          _ParseStatus((byte)((oea as OperationStatusAndValueEventArgs).OperationStatus));
          _DisableRelease();
          _Notify2Update(oea as OperationEventArgs);
          break;
        // Any other operation type skips status parsing and value conversion and goes straight to
        // subscribers.
        default:
          if (_operationStatusChangedEvent != null)
            _operationStatusChangedEvent(this, oea);
          break;
      }
      // Cleared after every reply, so _currentProcedure only refers to a procedure still awaiting
      // its answer.
      _currentProcedure = null;
    }

    protected void _currentProcedure_DeviceOfflineEvent(object sender)
    {
      // The next poll or read reply sets this back to true. Through _OldIsValueValid, that forces
      // a notification even if the value did not change.
      _IsValueValid = false;
      if (_networkStatusChangedEvent != null)
        _networkStatusChangedEvent(this);
      _currentProcedure = null;
    }

    #endregion

    #region Private

    private void _ParseStatus(byte status)
    {
      // Bit 0 set means unreliable and bit 1 set means overridden. For example, status 0x03 gives
      // unreliable and overridden, and 0x00 gives reliable and not overridden.
      _isReliable = (((status & 0x01) == 0) ? true : false);

      _isOverridden = (((status & 0x02) == 0) ? false : true);

    }

    // <summary>
    // Esta funcion es llamada cuando se recibe un valor valido o operacion satisfactoria,
    // actualiza el valor del punto y dispara el evento OperationStatusChangedEvent
    // si el valor, el estado o la validez han cambiado
    // </summary>
    private void _Notify2Update(OperationEventArgs oea)
    {
      // Any exception during conversion or comparison is swallowed. The stored value, status and
      // _isInitializing then stay as they were, and no event is raised.
      try
      {
        IValue val = null;

        if (_type is INumericType)
        {
          // Numeric values are reduced to a double and rebuilt in the point's type under the
          // current measure system.
          double foo = (((INumericValue)((oea as OperationStatusAndValueEventArgs).OperationValue))).ToNumeric();
          val = (_type as INumericType).CreateValue(foo, _measureSystem);
        }
        else if (_type is IStructType)
          {
            // Struct values are serialized to raw bytes, and only the first _type.Length bytes are
            // decoded as the point's type. For example, 8 received bytes and a type length of 4
            // keeps bytes 0 to 3. With fewer bytes than the length, Array.Copy throws and the
            // update is dropped.
            IArrayValue foo1 = (IArrayValue)(oea as OperationStatusAndValueEventArgs).OperationValue;
            byte[] bar = JALBERIO.Common.Items.Converter.ValueToRaw(foo1.Type, foo1, true);
            byte[] sbar = new byte[this._type.Length];
            Array.Copy(bar, 0, sbar, 0, this._type.Length);
            val = JALBERIO.Common.Items.Converter.RawToValue(this._type, sbar, true);
          }
        else
        {
          // Every other type is rebuilt from its text form. The measure-system overload is used
          // only when both the watched item's type and the point's type are numeric.
          string sVal = (((oea as OperationStatusAndValueEventArgs).OperationValue).ToString());
          if (this._item != null && this._item.Type is INumericType && _type is INumericType) //Enumerated or Discrete
            val = (_type as INumericType).CreateValue(sVal, _measureSystem);
          else
            val = _type.CreateValue(sVal);
        }

        Byte point_status = (byte)(oea as OperationStatusAndValueEventArgs).OperationStatus;

        // Measure systems are aligned so the text comparison below compares values in the same
        // units.
        if ((this._value as INumericValue) != null)
          (_value as INumericValue).System = _measureSystem;

        if ((this._value as INumericValue) != null)
          (val as INumericValue).System = _measureSystem;

        // Notifies on the first update, when there is no stored value, when the text form differs,
        // when the status byte differs, or when validity changed. For example, an unchanged "21.5"
        // with an unchanged status still notifies if validity went from false to true.
        if (this._isInitializing ||
          this._value == null ||
          this._value.ToString() != val.ToString() ||
          this._status != point_status ||
          this._OldIsValueValid != this._IsValueValid)
        {
          // The watched item is updated before the stored value, so subscribers to the event below
          // see both already updated.
          if (this._item != null)
            (this._item as WatchedItem).UpdateValue(val);

          this._value = val;
          this._status = point_status;
          this._isInitializing = false;

          if (_operationStatusChangedEvent != null)
            _operationStatusChangedEvent(this, oea);
        }
      }
      catch (Exception)
      { }
    }

    private void _EnableRelease()
    {
      // The Contains check keeps KEY_POINT_RELEASE in the list at most once across repeated
      // override replies.
      if (!_supportedOperations.Contains(eKeyPointOperation.KEY_POINT_RELEASE))
        _supportedOperations.Add(eKeyPointOperation.KEY_POINT_RELEASE);
    }

    private void _DisableRelease()
    {
      // List.Remove drops only the first occurrence; the guard in _EnableRelease keeps it to one.
      if (_supportedOperations.Contains(eKeyPointOperation.KEY_POINT_RELEASE))
        _supportedOperations.Remove(eKeyPointOperation.KEY_POINT_RELEASE);
    }

    public int CompareTo(Object obj)
    {
      if (obj is GenericN2Point)
      {
        GenericN2Point genericPoint = (GenericN2Point)obj;
        // The stored text is compared with the parsed number's text. For example, "007" does not
        // match "7" here, but the numeric comparison below still returns 0.
        if (_objectNumber == genericPoint.ObjectNumber.ToString())
          return 0;
        else
        {
          int thisObjNumber = Convert.ToInt32(_objectNumber);
          int objNumberToCompare = Convert.ToInt32(genericPoint.ObjectNumber);
          return thisObjNumber.CompareTo(objNumberToCompare);
        }                
      }
      // Reached for null and for any object that is not a GenericN2Point.
      throw new ArgumentException("Compared object isn't a CommProN2Point object.");
    }
        
    public void Dispose()
    {
      Dispose(true);
      // Stops the finalizer from running for this object, since Dispose has already run.
      GC.SuppressFinalize(this);
    }

    protected void Dispose(Boolean disposing)
    {
      // Nothing is released here. Disposal only sets the flag that makes the Create...Request
      // methods throw.
      if (!_disposed)
      { 
                
      }
      // Set unconditionally, so calling Dispose more than once is harmless.
      _disposed = true;

    }

    #endregion
  }
}
