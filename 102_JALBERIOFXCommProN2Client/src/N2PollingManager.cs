/*
 * Runs two independent timer loops against one server: a device loop that steps round-robin
 * through a device list and enqueues one device status request per tick on the worker, and a point
 * loop that walks a watch list once a second and enqueues a point request when a point's counter
 * reaches its polling rate. The device tick interval is the configured cycle time divided by the
 * number of devices, with a floor of 250 ms, so each device is visited about once per cycle. Both
 * loops stop themselves and empty their list when the server has no open network interface.
 * Replacing either list first busy-waits until a point-loop pass that is reading it finishes,
 * raising a request flag that makes that pass break out early.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Timers;
namespace JALBERIO.FXCommProN2.Client
{
	/// <summary>
	/// It takes in input the list of devices and points to be polled,
	/// calculating the polling rate of each device
	/// </summary>
	class N2PollingManager
	{
		#region Constants

		/// <summary>
		/// Full cycle time in ms for visiting every polled device once, not the per-device
		/// interval; the per-device interval is this value divided by the device count.
		/// </summary>
		private const double DEFAULT_DEVICES_TIME_INTERVAL = 5000;
		/// <summary>
		/// Point tick period in ms; point counters advance by one per tick, so point polling rates
		/// are counted in these ticks.
		/// </summary>
		private const double POINTS_TIMER_INTERVAL = 1000;

		/// <summary>
		/// Floor on the device tick interval: 40 devices with a 5000 ms cycle give 5000 / 40 = 125,
		/// which is raised to 250, so a full pass then takes 10 s.
		/// </summary>
		private const double MIN_DEVICES_TIME_INTERVAL = 250;

		#endregion

		#region Private Fields

		private JALBERIO.FXCommProN2.Server.Interfaces.IN2NetworkServer _server;
		/// <summary>
		/// Set only in the constructor, to the handle of the last open interface found; the timer
		/// ticks re-scan the interfaces on their own.
		/// </summary>
		private int _interfaceHandle;
		private Worker _worker;

		private System.Timers.Timer _devicesTimer;
		private System.Timers.Timer _pointsTimer;

		private List<IN2Device> _polledDevicesList;
		private List<ICommProN2Point> _polledPointsList;

		private double _maxDevicesPollingRate;
		/// <summary>
		/// Position of the next device to poll in _polledDevicesList; it wraps to 0 after the last
		/// device.
		/// </summary>
		private int _deviceIndex;

		private bool _devicePollingRunning;
		private bool _pointPollingRunning;

		// avoids access denied when the lists are being changed
		private bool _deviceListLocked;
		/// <summary>
		/// True for the whole point tick, and cleared in a finally block even when the tick throws;
		/// _deviceListLocked is held only while _isOwnerDeviceOnLine walks the device list.
		/// </summary>
		private bool _pointListLocked;

		/// <summary>
		/// One-shot requests raised by a waiting list replacement; the loop that sees one clears it
		/// and stops walking its list for the current pass.
		/// </summary>
		private bool _stopsDevicesPollingRequest;
		private bool _stopsPointsPollingRequest;

		#endregion

		#region Ctors

		/// <summary>
		/// Neither timer is started here; the device timer has no interval of its own until
		/// _UpdateDevicesPollingModel runs, while the point timer is fixed at one second.
		/// </summary>
		public N2PollingManager(IN2NetworkServer server, Worker worker)
		{
			_server = server;
			_worker = worker;
			foreach (IN2NetworkInterface networkInterface in server.NetworkInterfaces)
			{
				if (networkInterface.IsOpened)
				{
					_interfaceHandle = networkInterface.Handle;
				}
			}
			_devicePollingRunning = false;
			_pointPollingRunning = false;
			_maxDevicesPollingRate = DEFAULT_DEVICES_TIME_INTERVAL;
			_deviceIndex = 0;

			_devicesTimer = new System.Timers.Timer();
			_devicesTimer.Elapsed += new ElapsedEventHandler(_deviceTimer_Elapsed);

			_pointsTimer = new System.Timers.Timer(POINTS_TIMER_INTERVAL);
			_pointsTimer.Elapsed += new ElapsedEventHandler(_pointsTimer_Elapsed);
		}

		#endregion

		#region Device Polling Public Methods

		/// <summary>
		/// Stores the caller's list object itself, not a copy, so later changes the caller makes to
		/// it are seen by the next tick; the index resets so polling restarts at the first device.
		/// </summary>
		public void SetPolledDevicesList(ref List<IN2Device> list)
		{
			_stopsDeviceListPolling();
			_polledDevicesList = list;
			_deviceIndex = 0;
			// For a non-empty list the interval is recalculated at the start of the next device
			// tick instead.
			if (_polledDevicesList.Count == 0)
			{
				_UpdateDevicesPollingModel();
			}
		}

		/// <summary>
		/// P is the full cycle in ms: with P = 2000 and 4 devices the tick interval becomes 500 ms.
		/// </summary>
		public void SetDevicePollingRate(Double P)
		{
			_maxDevicesPollingRate = P;
			if (_polledDevicesList != null)
			{
				_UpdateDevicesPollingModel();
			}
		}

		public void StartDevicesPolling()
		{
			if (!_devicePollingRunning)
			{
				// With an empty list nothing starts and the running flag stays false.
				if (_polledDevicesList.Count > 0)
				{
					_devicesTimer.Start();
					_devicePollingRunning = true;
				}
			}
		}

		public void StopDevicesPolling()
		{
			if (_devicePollingRunning)
			{
				_devicesTimer.Stop();
				_stopsDeviceListPolling();
				_devicePollingRunning = false;
			}
		}

		/// <summary>
		/// Enqueues a one-off status request outside the timer cycle, passing 0 where timer ticks
		/// pass 5.
		/// </summary>
		public void ReadDeviceStatus(IN2Device dev)
		{
			N2Device device = dev as N2Device;
			WorkerRequest req = device.CreateDevicePollingRequest(0);
			_worker.Enqueue(req);
		}

		/// <summary>
		/// Each tick polls exactly one device; recalculating the interval first lets a change in
		/// list size take effect from this tick.
		/// </summary>
		private void _deviceTimer_Elapsed(object sender, ElapsedEventArgs e)
		{
			bool serverIsOnline = false;
			WorkerRequest req;

			_UpdateDevicesPollingModel();
			foreach (IN2NetworkInterface networkInterface in _server.NetworkInterfaces)
			{
				if (networkInterface.IsOpened)
				{
					serverIsOnline = true;

					if (_polledDevicesList != null && _polledDevicesList.Count > 0)
					{
						// Only the first open interface is considered; both breaks leave the scan
						// after it.
						req = (_polledDevicesList[_deviceIndex] as N2Device).CreateDevicePollingRequest(5);

						if (req != null)
						{	// the device might be simulated
							_worker.Enqueue(req);
						}

						// With 3 devices the index runs 0, 1, 2, 0, …
						if (++_deviceIndex == _polledDevicesList.Count)
						{
							_deviceIndex = 0;
						}
						break;
					}
					break;
				}
			}

			// No open interface: the timer stops and the list is emptied, and because it is the
			// caller's own list object, the caller sees it emptied too; StartDevicesPolling then
			// does nothing until a non-empty list is set.
			if (!serverIsOnline)
			{
				_devicesTimer.Stop();
				_polledDevicesList.Clear();
				_devicePollingRunning = false;
			}
		}

		private void _UpdateDevicesPollingModel()
		{
			_devicesTimer.Interval = _CalculateDevicesActualPollingRate();
		}

		private double _CalculateDevicesActualPollingRate()
		{
			double returnValue;
			if (_polledDevicesList != null && _polledDevicesList.Count > 0)
			{
				returnValue = _maxDevicesPollingRate / _polledDevicesList.Count;
				if (returnValue < MIN_DEVICES_TIME_INTERVAL)
				{
					returnValue = MIN_DEVICES_TIME_INTERVAL;
				}
			}
			else
			{
				returnValue = _maxDevicesPollingRate;
			}
			return returnValue;
		}

		#endregion

		#region Point Polling Public Methods

		/// <summary>
		/// Swaps the list only after any pass over the old one has finished; it neither starts nor
		/// stops the point timer.
		/// </summary>
		public void SetWatchList(ref List<ICommProN2Point> list)
		{
			_stopsPointListPolling();
			_polledPointsList = list;
		}

		public void StartWatchPolling()
		{
			if (!_pointPollingRunning)
			{
				if (_polledPointsList != null && _polledPointsList.Count > 0)
				{
					_pointsTimer.Start();
				}
				// The flag is set even when no timer was started because the list was empty or
				// null, so later StartWatchPolling calls do nothing until StopWatchPolling has
				// run.
				_pointPollingRunning = true;
			}
		}

		public void StopWatchPolling()
		{
			if (_pointPollingRunning)
			{
				_pointsTimer.Stop();
				_stopsPointListPolling();
				_pointPollingRunning = false;
			}
		}

		/// <summary>
		/// Counters run per point: with PollingRate 5 and the initial counter 60 the first tick
		/// polls at once and sets the counter to 1; it then counts 2, 3, 4, 5 and the point is
		/// polled again on the fifth tick after that, about every 5 s. A due point whose owner
		/// device is offline, or whose Enqueue returns nonzero, keeps its counter and is retried on
		/// the next tick.
		/// </summary>
		private void _pointsTimer_Elapsed(object sender, ElapsedEventArgs e)
		{
			bool serverIsOnline = false;
			_pointListLocked = true;
			try
			{

			foreach (JALBERIO.FXCommProN2.Server.Interfaces.IN2NetworkInterface networkInterface in _server.NetworkInterfaces)
			{
				if (networkInterface.IsOpened)
				{
					serverIsOnline = true;

					Console.WriteLine("Poll: " + _polledPointsList.Count.ToString());
					if (_polledPointsList.Count > 0)
					{
						foreach (ICommProN2Point point in _polledPointsList)
						{
							// A list replacement is waiting: the flag is consumed and the
							// remaining points are skipped this tick.
							if (!_stopsPointsPollingRequest)
							{
								GenericN2Point genericPoint = point as GenericN2Point;

								if (genericPoint.Counter >= genericPoint.PollingRate)
								{
									if (_isOwnerDeviceOnLine(genericPoint))
									{
										WorkerRequest q = genericPoint.CreatePointPollingRequest(10);
										int k = _worker.Enqueue(q);
										if (k == 0)
										{
											genericPoint.Counter = 1;
										}
									}
								}

								else
								{
									genericPoint.Counter += 1;
								}
								// A point that stays due with a counter above 100 goes back to 1
								// and waits a full period: for example, rate 50 with counter 120
								// and the owner offline restarts from 1, and the next try comes 49
								// ticks later.
								if (genericPoint.Counter > 100 && genericPoint.Counter > genericPoint.PollingRate)
								{
									genericPoint.Counter = 1;
								}
							}
							else
							{
								_stopsPointsPollingRequest = false;
								break;
							}
						}
					}
					break;
				}
			}

			if (!serverIsOnline)
			{
				_pointsTimer.Stop();
				_polledPointsList.Clear();
				_pointPollingRunning = false;
			}
			}
			finally
			{
				_pointListLocked = false;
			}

		}

		/// <summary>
		/// Matches the point to a polled device by N2 address; it returns false when no device
		/// matches, when a list replacement interrupts the search, or on any exception, including a
		/// null device list, so points of devices outside the device list are never polled.
		/// </summary>
		private bool _isOwnerDeviceOnLine(GenericN2Point p)
		{
			bool returnValue = false;
			try
			{
				_deviceListLocked = true;
				foreach (IN2Device d in _polledDevicesList)
				{
					if (!_stopsDevicesPollingRequest)
					{
						if (d.N2Address == p.DeviceAddress)
						{
							returnValue = d.NetworkStatus == NetworkStatus.Online;
							break;
						}
					}
					else
					{
						_stopsDevicesPollingRequest = false;
						break;
					}
				}
				_deviceListLocked = false;
			}
			catch (Exception)
			{
				returnValue = false;
				_deviceListLocked = false;
			}
			return returnValue;
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Busy-waits without sleeping until no reader holds the device list, raising the stop
		/// request so that the reader breaks out sooner; it returns at once when the list is not
		/// locked.
		/// </summary>
		private void _stopsDeviceListPolling()
		{
			const int ONCE_ONLY = 0;
			int waitingCycles = 0;
			do
			{
				if (_deviceListLocked)
				{
					if (waitingCycles == ONCE_ONLY)
					{
						_stopsDevicesPollingRequest = true;
					}
				}
			}
			while (_deviceListLocked);
		}

		private void _stopsPointListPolling()
		{
			const int ONCE_ONLY = 0;
			int waitingCycles = 0;
			do
			{
				if (_pointListLocked)
				{
					if (waitingCycles == ONCE_ONLY)
					{
						_stopsPointsPollingRequest = true;
					}
				}
			}
			while (_pointListLocked);
		}

		#endregion

		/// <summary>
		/// Orders points by ascending polling rate, with equal rates comparing as 0, in the shape
		/// List&lt;T&gt;.Sort accepts as a Comparison.
		/// </summary>
		private int _CompareItems(PollableN2Point p1, PollableN2Point p2)
		{
			int returnValue = 0;
			if (p1.PollingRate < p2.PollingRate)
			{
				returnValue = -1;
			}
			else
			{
				if (p1.PollingRate > p2.PollingRate)
				{
					returnValue = 1;
				}
			}
			return returnValue;
		}

		/// <summary>
		/// The casts throw InvalidCastException for a point that does not derive from
		/// PollableN2Point.
		/// </summary>
		private int _CompareItems(ICommProN2Point p1, ICommProN2Point p2)
		{
			int returnValue = 0;
			PollableN2Point polledPoint1 = (PollableN2Point)p1;
			PollableN2Point polledPoint2 = (PollableN2Point)p2;
			if (polledPoint1.PollingRate < polledPoint2.PollingRate)
			{
				returnValue = -1;
			}
			else
			{
				if (polledPoint1.PollingRate > polledPoint2.PollingRate)
				{
					returnValue = 1;
				}
			}
			return returnValue;
		}
	}

	/// <summary>
	/// Holds a point's polling rate in point-timer ticks (the rate in ms divided by 1000) and the
	/// tick counter that _pointsTimer_Elapsed advances and resets.
	/// </summary>
	abstract class PollableN2Point
	{

		#region Fields

		internal const double POINTS_TIMER_INTERVAL = 1000;

		protected double _pollingRate;
		protected double _previousPollingRate;
		protected int _counter;

		#endregion

		#region Ctors

		public PollableN2Point()
		{
			_previousPollingRate = _pollingRate = 5;
			// Starting at 60 makes any point whose rate is at most 60 ticks due on the very first
			// tick.
			_counter = 60;
		}

		public PollableN2Point(double pollingRate)
		{

			// For example, 10000 ms becomes 10 ticks.
			_previousPollingRate = _pollingRate = pollingRate / POINTS_TIMER_INTERVAL;
			_counter = 60;
		}

		#endregion

		#region Properties

		/// <summary>
		/// The getter returns _previousPollingRate: after setting 3000 it reads 3, and a later set
		/// of exactly 101000 changes only _pollingRate, so it still reads 3.
		/// </summary>
		public double PollingRate
		{
			get
			{
				return _previousPollingRate;
			}
			set
			{
				_pollingRate = value / POINTS_TIMER_INTERVAL;
				if (value != 101000)
				{
					_previousPollingRate = value / POINTS_TIMER_INTERVAL;
				}
			}
		}

		public int Counter
		{
			get { return _counter; }
			set { _counter = value; }
		}
		#endregion
	}
}
