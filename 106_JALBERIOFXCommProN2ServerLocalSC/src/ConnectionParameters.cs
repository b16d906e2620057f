/*
 * Parses a semicolon-separated key=value connection string into the phone number, user, password
 * and modem init commands, exposed as read-only properties. Keys match case-insensitively and
 * values keep their case. Empty segments are skipped, a repeated key keeps its last value, and an
 * unknown key throws.
 */
using System;

namespace JALBERIO.FXCommProN2.Server.LocalSCI
{
	public class ConnectionParameters
	{
		public const string PHONE_TAG = "phone";
		public const string USER_TAG = "user";
		public const string PASSWD_TAG = "passwd";
		public const string MODEM_INIT_TAG = "initmodem";

		public ConnectionParameters(string connectionString)
		{
			string[] parthToken;
			foreach (string partToken in connectionString.Split(';'))
			{
				// The limit of 2 keeps any further '=' inside the value, so "passwd=a=b" yields
				// "a=b".
				parthToken = partToken.Split(new char[] { '=' }, 2);
				switch (parthToken[0].ToLower())
				{
					case (""):
						continue;
					case (PHONE_TAG):
						phoneNumber = parthToken[1]; break;
					case (USER_TAG):
						userID = parthToken[1]; break;
					case (PASSWD_TAG):
						password = parthToken[1]; break;
					case (MODEM_INIT_TAG):
						modemInitCmds = parseAtCommands(parthToken[1]); break;
					default:
						throw new ApplicationException("unexpected token in connection string");
				}
			}
		}
		private string phoneNumber;
		private string userID;
		private string password;
		private string[] modemInitCmds;
		public string PhoneNumber
		{
			get
			{
				return phoneNumber;
			}
		}
		public string UserID
		{
			get
			{
				return userID;
			}
		}
		public string Password
		{
			get
			{
				return password;
			}
		}
		public string[] InitModemCmds
		{
			get
			{
				return modemInitCmds;
			}
		}
		private string[] parseAtCommands(string modemInitCmds)
		{
			// Example: "ATZ:ATM0" gives {"ATZ", "ATM0"}.
			string[] cmds = modemInitCmds.Split(':');
			return cmds;
		}
	}
}
