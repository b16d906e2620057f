/*
 * Plain fields that the serial link copies onto its port when it opens.
 */
using System;
using System.IO.Ports;

namespace JALBERIO.FXCommProN2.Server.LocalSCI
{
	public class N2SerialLinkOptions
	{
		public StopBits StopBits;
		public Int32 BaudRate;
		public Int32 DataBits;
	}
}
