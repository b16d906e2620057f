/*
 * Runs a queued sequence of firmware commands against a network device with the interface timeout
 * raised to 180000, then restores the device's settings.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware
{
	using JALBERIO.FXCommProN2.Client.Firmware.SubCommands;
	using JALBERIO.FXCommProN2.Server.Interfaces;
	using System;
    using JALBERIO.FXCommProN2.Server;
	using System.Collections.Generic;
    using System.Threading;

	public class FxFwDownload : IFxFwDownload
	{
		protected IN2NetworkDevice _networkDevice;
        /// <summary>
        /// Filled by AddCommand and run by Update in insertion order.
        /// </summary>
        private List<FwCommand> _CmdSequence;
		public FxFwDownload()
		{
			_CmdSequence = new List<FwCommand>();
		}

		public void AddCommand(FwCommand cmd)
		{
			_CmdSequence.Add(cmd);
		}

		public void Update(IN2NetworkDevice netDevice)
		{
			// These defaults are what gets restored if SetInterfaceTimeout or RuntimeBaudRate
			// throws before the real values are read.
			int iOldTimeOut = 4000;
			int iOldBaudRate = 9600;
			try
			{
				iOldTimeOut = FwUtils.SetInterfaceTimeout(netDevice, 180000);
				iOldBaudRate = netDevice.RuntimeBaudRate;

				foreach (FwCommand cmd in _CmdSequence)
				{
					cmd.Execute();
                    System.Threading.Thread.Sleep(1);
                }
			}
			catch (System.Exception e)
			{
				// Only the failure path restores the baud rate. The finally block still runs
				// afterwards to reset the timeout and end firmware mode.
				netDevice.ChangeRuntimeBaudRate(iOldBaudRate);
				throw e;
			}
			finally
			{
				// Set TIMEOUT to Default for all Direct Connect
				iOldTimeOut = FwUtils.SetInterfaceTimeout(netDevice, iOldTimeOut);
				netDevice.EndFirmwareMode();
			}
		}
    }
}
