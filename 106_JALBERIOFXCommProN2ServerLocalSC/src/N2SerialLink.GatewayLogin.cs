using System;
using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Server.LocalSCI
{
	public partial class N2SerialLink
	{
		/// <summary>
		/// Sends the user ID to the NetGateway, in the same ">...CR" form as the gateway entry
		/// frame; the gateway acknowledges with 'A'.
		/// </summary>
		/// <returns>error code</returns>
		private int sendUserID(string userID)
		{
			return sendGatewayLogin("USER " + userID);
		}

		/// <summary>
		/// Sends the password to the NetGateway after the user ID.
		/// </summary>
		/// <returns>error code</returns>
		private int sendPassword(string password)
		{
			return sendGatewayLogin("PASS " + password);
		}

		private int sendGatewayLogin(string text)
		{
			byte[] request = makeModemRequestBytes(">" + text);
			byte[] reply;
			int retCode = N2RawCmd(request, out reply);
			if (retCode != 0)
				return retCode;
			if (reply.Length == 0 || reply[0] != (byte)'A')
				return N2Exception.REPLY_NAK;
			return 0;
		}
	}
}
