/*
 * Static helpers: localized string lookup with a fallback to the key, a fixed culture name, and an
 * advanced-mode flag stored as a string value under a HKEY_LOCAL_MACHINE key.
 */
using System;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.Utilities;
using JALBERIO.FXCommProBacNet.UI.Application;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.UI;
using Microsoft.Win32;
using System.Globalization;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
	public class Utilities
	{

		private const string CommProSUBKEY = @"SOFTWARE\JALBERIO\FX CommPro BACnet";
		private const string CommProSettingsSUBKEY = @"SOFTWARE\JALBERIO\FX CommPro BACnet\Settings";
		private const string CultureInfoKey = "CultureInfo";
		private const string AdvModeKey = "AdvancedMode";
		private const string IAMTimeoutKey = "IAMTimeout";
		private const string DevicesPollingRateKey = "DevicesPollingRate";
		private const string ObjectsPollingRateKey = "ObjectsPollingRate";
		private const string ReadTimeoutKey = "ReadPropertyTimeout";
		private const string WritePriorityKey = "WritePropertyPriority";

		/// <summary>
		/// If GetString throws, for example on a null rsM, the key itself is returned.
		/// </summary>
		public static string GetTextFromKey (ResourceManager rsM, string Key)
		{
			try {
				return rsM.GetString (Key);
			} catch {
				// if the key is not defined return the key as string
				return Key.ToString ();
			}
		}

		public static string GetTextFromKey (eLocalization loc)
		{
			return BACnetResourcesManager.Instance ().GetString (loc.ToString ());
		}

		/// <summary>
		/// Always returns "en-US".
		/// </summary>
		public static string GetCultureInfo()
		{
			string retVal = "en-US"; //default US

			return retVal;
		}

		/// <summary>
		/// The getter opens the key for writing. It returns true only when the stored value equals
		/// "True" ignoring case; any other or absent value is overwritten with "False". A missing
		/// key, or any exception such as denied write access, yields false.
		/// </summary>
		public static bool IsAdvancedMode {
			get {
				bool retVal = false;
				try {
					RegistryKey key = Registry.LocalMachine.OpenSubKey (CommProSUBKEY, true);
					if (key != null) {
						string value = (string)key.GetValue (AdvModeKey);
						if (value != null && value.ToUpper () == Boolean.TrueString.ToUpper ()) {
							retVal = true;
						} else {
							key.SetValue (AdvModeKey, Boolean.FalseString, RegistryValueKind.String);
						}
					}
				} catch (Exception) {
					retVal = false;
				}
				return retVal;
			}
			// The setter stores "True" or "False"; every failure, including a missing key, is
			// swallowed silently.
			set {
				try {
					RegistryKey key = Registry.LocalMachine.OpenSubKey (CommProSUBKEY, true);
					key.SetValue (AdvModeKey, value.ToString (), RegistryValueKind.String);
				} catch {
				}
			}
		}
	}
}
