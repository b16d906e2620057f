/*
 * Reads a display definition in the older XML layout and builds a DisplayApplication from it.
 * Parse is the entry point. It takes the Display node's Application child and gets an
 * OldDisplayInfos mapper that turns old keys and type codes into current ids. It then fills
 * languages, texts, units, accounts, folders with their pages and points, enable conditions,
 * buttons, schedulers, LEDs and events in a fixed order. The helpers share the Application
 * element, the mapper and a map from string-table position to language id, and Parse replaces all
 * three on each call. Later steps look up objects that earlier steps created, so the call order in
 * Parse must be kept.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Text;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Types;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Display;

using JALBERIO.FX.Displays.Accounts;
using JALBERIO.FX.Displays.Buttons;
using JALBERIO.FX.Displays.Folders;
using JALBERIO.FX.Displays.Events;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.FX.Displays.Leds;
using JALBERIO.FX.Displays.Pages;
using JALBERIO.FX.Displays.Points;
using JALBERIO.FX.Displays.Schedulers;
using JALBERIO.FX.Displays.Synchronization;
using JALBERIO.FX.Profiles.Displays;

using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Collections;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities;

namespace JALBERIO.FX.Displays
{
	/// <summary>
	/// Parser for the older display layout. Its instance fields are replaced at the start of each
	/// Parse, so two Parse calls running at once on one instance would overwrite each other's
	/// state.
	/// </summary>
	internal class OldApdDisplayApplicationParser : DisplayApplicationParser
	{
		public const string APD_DISPLAY_NODE = "Display";

		/// <summary>
		/// Attribute and child-element names read from the Display node; the Name attribute is also
		/// read for folder and page names.
		/// </summary>
		public const string APD_DISPLAY_NAME = "Name";
		public const string APD_DISPLAY_APPLICATION = "Application";
		public const string APD_DISPLAY_TYPE = "DisplayType";

		/// <summary>
		/// The Application child of the Display node; every section query in this class
		/// (StringTables, PageGroups, AppKeys, AppLeds, Events, Schedulers) is made relative to it.
		/// </summary>
		private XmlElement _displayEl;
		/// <summary>
		/// Translates old button, task, LED, page, folder, point, preference and conversion keys
		/// into the ids used by the current display model.
		/// </summary>
		private OldDisplayInfos _oldDisplayMapper;
		private Dictionary<string, Dictionary<int, int>> _textKeyRemappingDictionary;
		/// <summary>
		/// Maps "lng" plus a string table's position to the language id it was registered under;
		/// "lng0" always holds the master language, and the other entries are added by
		/// _createLanguages.
		/// </summary>
		private Dictionary<string, string> m_langMap;

		public OldApdDisplayApplicationParser(DisplayControlApplication cntrApp)
			: base(cntrApp)
		{

		}

		#region Overrides

		/// <summary>
		/// Builds the whole application from one Display node; parts selects whether schedulers and
		/// events are parsed as well.
		/// </summary>
		internal override DisplayApplication Parse(XmlNode displayNode, eDisplayParts parts)
		{
			// A fresh map per call; _getMasterLanguage and _createLanguages fill it before
			// _parseLanguages reads it.
			m_langMap = new Dictionary<string, string>();

			DisplayApplication dispApp = null;
			XmlElement displayEl = displayNode as XmlElement;
			// Everything below reads from the Application child, not from the Display node itself.
			_displayEl = displayEl.SelectSingleNode(APD_DISPLAY_APPLICATION) as XmlElement;

			string displayName = displayEl.GetAttribute(APD_DISPLAY_NAME);
            
			_oldDisplayMapper = OldDisplayInfos.GetInstance(_displayBasePath, displayName);

			// DisplayType must be an integer attribute; a missing or non-numeric value makes
			// int.Parse throw before any object is built.
			eFXDisplayMode appType = (eFXDisplayMode)int.Parse(displayEl.GetAttribute(APD_DISPLAY_TYPE));
			string fwVersion = _getDisplayFwVersion(appType, displayName);
			// appVersion is fixed here, so the guard below depends only on the display name and
			// firmware version.
			string appVersion = "0.0";
			// Called before _createLanguages because it registers "lng0", and _createLanguages
			// then skips the table whose name matches the master language.
			string masterLang = _getMasterLanguage();

			if (!string.IsNullOrEmpty(displayName) && !string.IsNullOrEmpty(fwVersion) && !string.IsNullOrEmpty(appVersion))
			{
				// The builder returns the display model that matches this name and firmware
				// version; its limits (string length, levels, button and LED info) are used by
				// every later step.
				Display display = this._dispBuilder.Build(displayName, fwVersion) as Display;
				dispApp = new DisplayApplication(display, masterLang);
				dispApp.ApplicationType = appType;
				dispApp.SetControlApplication(_cntrApp);
				// Languages are created first, then application texts, then the old string tables
				// are loaded into them, then default system texts are added.
				_createLanguages(dispApp);
				AddApplicationTexts(dispApp);
                _parseLanguages(dispApp);
                AddDefaultSystemTexts(dispApp);
				_parseUoMSystems(dispApp);
				// Accounts come after languages and units but before folders; each step only needs
				// the account levels held on the display model.
				_parseAccounts(dispApp);

				// Folders and their pages must exist before enable conditions, buttons and LEDs
				// run, because those steps look up folders, pages and targets by id.
				_parseFolders(dispApp);
				_parseEnableConditions(dispApp);
				this.ParseButtons(dispApp);
				// Flag test: schedulers are parsed only when the Schedulers bit is set in parts.
				if ((parts & eDisplayParts.Schedulers) == eDisplayParts.Schedulers)
				{
					_parseSchedulers(dispApp);
				}

                // Runs after all text-adding steps so system texts can copy the user texts already
                // loaded for each language.
                _updateSystemTexts(dispApp);

                dispApp.SetControlApplication(_cntrApp);
				// Buttons are sorted before Update so the update sees the final button order.
				SortApplicationButtons(dispApp);
				Update(dispApp, _cntrApp, parts);

				// LEDs are parsed after Update, so their sources are resolved against the updated
				// application.
				this.ParseLeds(dispApp);
				if ((parts & eDisplayParts.Events) == eDisplayParts.Events)
				{
					this._parseEvents(dispApp);
				}

                UpdateUoMPreference(dispApp);
            }
			else
			{
				// Reached when the display name is empty or the firmware version lookup gave an
				// empty string.
				throw new DisplayException("Invalid file Format");
			}

			return dispApp;
		}

		#endregion

		#region Languages

		/// <summary>
		/// Registers every non-master string table as a language and records its position in
		/// m_langMap. Unnamed tables are named "lang" plus a counter of unnamed tables. Example: if
		/// the first table (the master) has no Language attribute, it becomes "lang0", matches the
		/// master name and is skipped; an unnamed second table then becomes "lang1" and is stored
		/// under "lng1".
		/// </summary>
		private void _createLanguages(DisplayApplication dispApp)
		{
			XmlNode stNode = _displayEl.SelectSingleNode("StringTables");
			int i = 0;
			int j = 0;

			foreach (XmlElement stEl in stNode.ChildNodes)
			{
				string language = stEl.GetAttribute("Language");

				if (string.IsNullOrEmpty(language))
				{
					// i counts only unnamed tables, while j counts every table, so the "lng" keys
					// follow table positions.
					language = "lang" + i++;
				}

				if (language != dispApp.MasterLanguage)
				{
					// The id returned by AddLanguage is stored rather than the raw name, because
					// later lookups in _parseLanguages go through this id.
					string addedLang = dispApp.Languages.AddLanguage(language, language);
					m_langMap.Add("lng" + j, addedLang);
				}

				j++;
			}
		}

		/// <summary>
		/// Finds the firmware version of the named display among the master or stand-alone device's
		/// local or remote display templates. The name match ignores case. When no template
		/// matches, or the list is null, the fixed fallback version is returned instead of failing.
		/// </summary>
		private string _getDisplayFwVersion(eFXDisplayMode appType, string displayName)
		{
			// Find returns the first device application flagged as master or stand-alone.
			IDisplayDeviceApplication masterApp = _cntrApp.DeviceApplications.Find(da => da.IsMasterOrStandAloneApplication);
			IList<IDisplayTemplate> displayList = null;
			// Local mode reads the device's local display list; every other mode reads the remote
			// list.
			if (appType == eFXDisplayMode.Local)
			{
				displayList = masterApp.Device.LocaleDisplays;
			}
			else
			{
				displayList = masterApp.Device.RemoteDisplays;
			}

			if (displayList != null)
			{
				foreach (IDisplayTemplate displayTemplate in displayList)
				{
					if (displayTemplate.Name.ToUpper().Equals(displayName.ToUpper()))
					{
						return displayTemplate.FWversion;
					}
				}
			}
			return "0000";
		}

		/// <summary>
		/// The first StringTables child is taken as the master language table; an unnamed one gets
		/// "lang0", which is the same name _createLanguages gives the first unnamed table, so both
		/// methods agree.
		/// </summary>
		private string _getMasterLanguage()
		{
			XmlNode stNode = _displayEl.SelectSingleNode("StringTables");
			XmlElement masterLangEl = (XmlElement)stNode.FirstChild;
			string masterLanguage = masterLangEl.GetAttribute("Language");

			if (string.IsNullOrEmpty(masterLanguage))
			{
				masterLanguage = "lang0";
			}

			m_langMap.Add("lng0", masterLanguage);

			return masterLanguage;
		}

		/// <summary>
		/// Loads each string table's UserText entries into its language. Table position i is turned
		/// into a language id through m_langMap, so every position must have been registered by the
		/// earlier methods. Only the master table (position 0) affects the next free user text id,
		/// which is set to one past the largest master id seen.
		/// </summary>
		private void _parseLanguages(DisplayApplication dispAppl)
		{
			XmlNode stNode = _displayEl.SelectSingleNode("StringTables");
			int maxID = 0;

			_textKeyRemappingDictionary = new Dictionary<string, Dictionary<int, int>>();

			for (int i = 0; i < stNode.ChildNodes.Count; i++)
			{
				string langID = m_langMap["lng" + i];
				XmlElement stEl = (XmlElement)stNode.ChildNodes[i];
				ApplicationLanguage dispLang = (ApplicationLanguage)dispAppl.Languages[langID];

				XmlNodeList utNodes = stEl.SelectNodes("UserText");
				foreach (XmlElement utEl in utNodes)
				{
					string text = utEl.GetAttribute("Text");
					// Master texts also track the largest id; other languages only add texts under
					// the same ids.
					if (i == 0)
					{
						maxID = _addMasterLanguageText(dispAppl, maxID, dispLang, utEl, text);
					}
					else
					{
						_addOtherLanguageText(dispAppl, dispLang, utEl, text);
					}
				}
			}
			// Example: master keys whose numeric parts go up to 9 give ids up to 10, so the next
			// user text id becomes 11.
			dispAppl.SetNextUserTextID(maxID + 1);
		}

		/// <summary>
		/// Adds one translated text. The first character of STKey is dropped and the rest is parsed
		/// and raised by one, so a key with numeric part 4 is stored as id 5, matching the master
		/// text with the same key.
		/// </summary>
		private void _addOtherLanguageText(DisplayApplication dispAppl, ApplicationLanguage language, XmlElement utEl, string text)
		{
			string origStKey = utEl.GetAttribute("STKey");
			int stID = int.Parse(origStKey.Substring(1));
			stID++;
			UserText userText = new UserText(text, dispAppl.Display.MaxStringLength);
			language.AddUserText(stID, userText);
		}

		/// <summary>
		/// Same key-to-id rule as for other languages (numeric part plus one), and also returns the
		/// larger of maxID and the new id so the caller can compute the next free id.
		/// </summary>
		private static int _addMasterLanguageText(DisplayApplication dispAppl, int maxID, ApplicationLanguage language, XmlElement utEl, string text)
		{
			string origStKey = utEl.GetAttribute("STKey");
			int stID = int.Parse(origStKey.Substring(1));
			stID++;
			if (stID > maxID)
			{
				maxID = stID;
			}
			// The display's maximum string length is passed to each UserText, so every text is
			// bound to this display's limit.
			UserText userText = new UserText(text, dispAppl.Display.MaxStringLength);
			language.AddUserText(stID, userText);
			return maxID;
		}

        /// <summary>
        /// Copies the old layout's system texts into each language's system text entries. A system
        /// text is matched to SystemTexts/IP by its capability id (Type) and its own id (SubType).
        /// The matched user text's key is turned into an id with the numeric-part-plus-one rule. If
        /// that user text has no occurrences, it is removed after the scan, so it does not stay as
        /// an unused user text.
        /// </summary>
        private void _updateSystemTexts(DisplayApplication dispApp)
        {
            foreach (ApplicationLanguage lang in dispApp.Languages)
            {
                List<int> toRemove = new List<int>();
                foreach (IApplicationSystemText systemText in lang.ApplicationSystemTexts)
                {
                    int type = systemText.Capability.Id;
                    int subType = systemText.Id;

                    // Example: capability id 3 and system text id 2 give the query
                    // SystemTexts/IP[@Type='3'][@SubType='2']/UserText.
                    string xpathQuery = string.Format("SystemTexts/IP[@Type='{0}'][@SubType='{1}']/UserText", type, subType);
                    XmlElement utEl = (XmlElement)_displayEl.SelectSingleNode(xpathQuery);

                    if (utEl != null)
                    { 
                        string valStr = utEl.GetAttribute("STKey").Substring(1);
                        int val = int.Parse(valStr);
                        val++;

                        // When the referenced user text is missing in this language, the system
                        // text is updated with an empty string.
                        string text = "";
                        IUserText sysText = lang.GetUserText(val);
                        if (sysText != null)
                        {
                            text = sysText.Text;
                            if (sysText.Occurencies == 0)
                            {
                                toRemove.Add(val);
                            }
                        }

                        UpdateSystemText(lang, type, subType, text);
                    }
                }

                // Removal waits until the loop over the system texts has ended, so the language's
                // texts do not change while they are being read.
                foreach (int val in toRemove)
                {
                    lang.RemoveUserText(val);
                }
            }
        }

        #endregion

        #region Accounts

        /// <summary>
        /// Creates one account per child of the Passwords element; without that element no accounts
        /// are added. The user name also serves as the account id, so two entries with the same
        /// user produce two accounts with the same id.
        /// </summary>
        private void _parseAccounts(DisplayApplication dispAppl)
		{
			XmlNode acsNode = _displayEl.SelectSingleNode("Passwords");
			if (acsNode == null)
			{
				return;
			}

			foreach (XmlElement acEl in acsNode.ChildNodes)
			{
				string userName = acEl.GetAttribute("User");
				string id = userName;
				string value = acEl.GetAttribute("Value");
				// The stored value goes through Encrypter.DeCrypt before it is handed to the
				// account.
				value = Encrypter.DeCrypt(value, "");

				int level = int.Parse(acEl.GetAttribute("Level"));
				ILevel accLevel = dispAppl.Display.AccountsInfo.GetLevel(level);

				Account newAccount = new Account(id, userName, value, accLevel, dispAppl);
				// Subscribed so the application is notified when this account's password level
				// changes.
				newAccount.PasswordLevelChanged += new EventHandler<NotifyCollectionEventArgs>(dispAppl.acc_PasswordLevelChanged);
				dispAppl.Accounts.Add(newAccount);
			}
		}

		#endregion

		#region Buttons

		/// <summary>
		/// Builds application buttons from AppKeys. Each AppKey's assigned keys are mapped to
		/// current button ids and joined with "+" into a combination id. An existing button with
		/// the same id is reused, so a repeated combination adds its tasks to the same button.
		/// Events on the button set are frozen for the whole loop and released once at the end.
		/// </summary>
		protected internal override void InnerParseButtons(DisplayApplication dispAppl)
		{
			XmlNode appKeysNode = _displayEl.SelectSingleNode("AppKeys");
			if (appKeysNode == null)
			{
				return;
			}

			dispAppl.ApplicationButtons.FreezeEvents();

			ButtonsInfo bi = (ButtonsInfo)dispAppl.Display.ButtonsInfo;
			foreach (XmlElement appKeyEl in appKeysNode.ChildNodes)
			{
				// Example: old keys mapped to 3 and 5 give "3+5+", and the trailing "+" is cut
				// off. An AppKey needs at least one AssKey child, since an empty string cannot be
				// shortened by one.
				string btnIDs = "";
				XmlNode assKeysNode = appKeyEl.SelectSingleNode("AssKeys");
				foreach (XmlElement assKeyEl in assKeysNode.ChildNodes)
				{
					string oldBtnId = assKeyEl.GetAttribute("Key");
					int newBtnId = _oldDisplayMapper.GetButton(oldBtnId);
					btnIDs += newBtnId + "+";
				}
				btnIDs = btnIDs.Substring(0, btnIDs.Length - 1);
				
				ObservableSet<IButton> buttons = bi.GetButtons(btnIDs);
				bool autoRepeat = appKeyEl.GetAttribute("AutoRepeat") == "1";
				int level = int.Parse(appKeyEl.GetAttribute("PwdLevel"));
				ILevel accLevel = dispAppl.Display.AccountsInfo.GetLevel(level);

				IApplicationButton appBtn = dispAppl.ApplicationButtons.Find(item => item.Id == btnIDs);
				if (appBtn == null)
				{
					// New buttons start at level 0 with the task limits from ButtonsInfo; the real
					// level is set just below.
					appBtn = new ApplicationButton(buttons, dispAppl.Display.AccountsInfo.GetLevel(0), bi.MaxTaskOnPress, bi.MaxTaskOnRelease); 
					dispAppl.ApplicationButtons.Add(appBtn);
				}
				// The XML autorepeat and password level are applied only when the button type
				// allows them; otherwise autorepeat is off and the level stays at 0.
				if (appBtn.AllowsAutorepeat)
				{
					appBtn.Autorepeat = autoRepeat;
				}
				else
				{
					appBtn.Autorepeat = false;
				}
				if (appBtn.AllowsPasswordProtection)
				{
					appBtn.PasswordLevel = accLevel;
				}
				else
				{
					appBtn.PasswordLevel = dispAppl.Display.AccountsInfo.GetLevel(0);
				}

				// Press and release tasks are read from separate child elements; a missing element
				// is skipped by loadTasks.
				XmlNode onPressEl = appKeyEl.SelectSingleNode("OnPress");
				loadTasks(dispAppl, onPressEl, appBtn.TaskOnPress);
				
				XmlNode onReleaseEl = appKeyEl.SelectSingleNode("OnRelease");
				loadTasks(dispAppl, onReleaseEl, appBtn.TaskOnRelease);
			}

			dispAppl.ApplicationButtons.UnFreezeEvents();
		}

		/// <summary>
		/// Adds the tasks under one OnPress or OnRelease node to the button's task set. It clamps
		/// and rounds each validation time, maps the old function name to a task, then resolves the
		/// task's target from an IP element or a Page attribute. A task is added only when a target
		/// was resolved; otherwise it is dropped. Tasks are added with events frozen.
		/// </summary>
		private void loadTasks(DisplayApplication dispAppl, XmlNode tasksNode, ObservableSet<IApplicationTask> tasks)
		{
			if (tasksNode != null)
			{
				ButtonsInfo bi = (ButtonsInfo)dispAppl.Display.ButtonsInfo;
				tasks.FreezeEvents();
				foreach (XmlElement taskEl in tasksNode.ChildNodes)
				{
					// The validation time is first clamped to the display's lower and upper limits
					// and then rounded up to a multiple of the lower limit. Example: lower 100,
					// upper 1000, value 250 gives 2 steps with remainder 50, so it becomes 300;
					// 1500 is clamped to 1000.
					int validationTime = int.Parse(taskEl.GetAttribute("ValidateTime"));
					if (validationTime > dispAppl.Display.ButtonsInfo.UpperValidationTime)
					{
						validationTime = dispAppl.Display.ButtonsInfo.UpperValidationTime;
					}
					else if (validationTime < dispAppl.Display.ButtonsInfo.LowerValidationTime)
					{
						validationTime = dispAppl.Display.ButtonsInfo.LowerValidationTime;
					}

					int rest = -1;
					long steps = Math.DivRem(validationTime, dispAppl.Display.ButtonsInfo.LowerValidationTime, out rest);
					if (rest > 0)
					{
						validationTime = (int)(steps + 1) * dispAppl.Display.ButtonsInfo.LowerValidationTime;
					}
					string functionString = taskEl.GetAttribute("Function");
					int taskIndex = _oldDisplayMapper.GetTask(functionString);

					ITask task = bi.GetTask(taskIndex);

					XmlElement trgKeyEl = (XmlElement)taskEl.SelectSingleNode("IP");

					// sKey keeps the key before page remapping, because the old page type lookup
					// below needs the key as written in the old file.
					string sKey = "";
					string trgKey = "";

					if (trgKeyEl != null)
					{
						trgKey = trgKeyEl.GetAttribute("AMKey");
						sKey = trgKey;
					}
					else if (taskEl.HasAttribute("Page")) //shows page
					{
						trgKey = taskEl.GetAttribute("Page");
						sKey = trgKey;
						// Page keys from the old file are rewritten into the current key format
						// before the target lookup.
						trgKey = _oldDisplayMapper.RemapOldPageKeys(trgKey);
					}

					IApplicationTarget target = null;

					if (trgKey != "")
					{
						target = dispAppl.GetTarget(trgKey);
					}

					// Targets that are control data points bound to non-permanent device items are
					// discarded, so the fallback below may still replace them.
					if (target is ControlDataPoint && (target as ControlDataPoint).ReferencedItem is IDeviceItem && !((target as ControlDataPoint).ReferencedItem as IDeviceItem).IsPermanent)
					{
						target = null;
					}

					// When no target is found, the old page type for sKey is mapped to a new type.
					// If it equals the named type constant, the setup page of the
					// specific-application folder is used as the target.
					if (target == null)
					{
						int oldType = _oldDisplayMapper.GetPageTypeFromOldApd(_displayEl, sKey);
						int newType = _oldDisplayMapper.GetPageType(oldType.ToString());
						const int aa2xPageType = 7;

						if (newType == aa2xPageType)
						{
							IFolder folder = dispAppl.Folders.Find(fld => fld.Type.Id == FolderTypeEnum.SpecificApplication);
							if (folder != null)
							{
								IPage page = folder.Pages.Find(pg => pg.Type.Id == PageTypeEnum.SetupPage);
								if (page != null)
								{
									target = page;
								}
							}
						}
					}

					if (trgKey == null || target != null)
					{
						// A task is mandatory unless Removable is "1"; a missing attribute also
						// gives a mandatory task.
						bool mandatory = taskEl.GetAttribute("Removable") != "1";

						IApplicationTask appTask = new ApplicationTask(task);
						tasks.Add(appTask);
						appTask.ValidationTime = validationTime;
						appTask.Target = target;
						appTask.IsMandatory = mandatory;
					}
				}
				tasks.UnFreezeEvents();
			}
		}

		#endregion

		#region Leds

		/// <summary>
		/// Attaches LED conditions to application LEDs from AppLeds. Each entry names an LED
		/// through the mapper and selects an already existing application LED with that LED id. The
		/// source is either a page (Page attribute) or an item (IP element with AMKey). A condition
		/// is added only when a source was found, and its blink modes are then set per state.
		/// </summary>
		protected internal override void InnerParseLeds(DisplayApplication dispAppl)
		{
			XmlNode appLedsNode = _displayEl.SelectSingleNode("AppLeds");
			if (appLedsNode == null)
			{
				return;
			}

			dispAppl.ApplicationLeds.FreezeEvents();

			LedsInfo li = (LedsInfo)dispAppl.Display.LedsInfo;
			// The pooled LED builder is cast to its concrete type and creates each LedCondition
			// for a source.
			ApplicationLedBuilder appLedBuilder = (ApplicationLedBuilder)dispAppl.BuildersPool.GetBuilder<IApplicationLedBuilder>();
			
			foreach (XmlElement appLedEl in appLedsNode.ChildNodes)
			{
				int ledId;
				IApplicationLed appLed;
				{
					string assLedKey = appLedEl.GetAttribute("AssLedKey");
					ledId = _oldDisplayMapper.GetLed(assLedKey);
					ILed led = li.GetLed(ledId);

					// The application LED for this id is expected to exist already; LedConditions
					// is used below without a null check.
					appLed = dispAppl.ApplicationLeds.Find(ld => ld.Led.Id == led.Id);
				}

				string trgKey = "";
				IApplicationSource source = null;
				if (appLedEl.HasAttribute("Page")) //showspage
				{
					Predicate<IFolder> predicate = null;
					{
						string pageDescriptor = appLedEl.GetAttribute("Page");
						trgKey = _oldDisplayMapper.RemapOldPageKeys(pageDescriptor);
						// The folder id is the part of the page descriptor before "Pages", without
						// the one separator character in front of it; for a descriptor like
						// "G1/Pages/P2" this gives "G1".
						string folderId = pageDescriptor.Substring(0, pageDescriptor.IndexOf("Pages") - 1);

						int oldType = _oldDisplayMapper.GetFolderTypeFromOldApd(_displayEl, folderId);
						int newType = _oldDisplayMapper.GetFolderType(oldType.ToString());

						IFolderType folderType = dispAppl.Display.FoldersInfo.GetFolderType((FolderTypeEnum)newType);
						// Pages in virtual folders are found by folder type and by the page id
						// after the first "/" of the remapped key; other pages are resolved
						// through GetSource.
						if (folderType.IsVirtual)
						{
							IFolder folder = dispAppl.Folders.Find(predicate ?? (predicate = fld => fld.Type == folderType));
							if (folder != null)
							{
								string sId = trgKey.Substring(trgKey.IndexOf('/') + 1);
								source = folder.Pages.Find(pg => ((pg as Page).ID == sId));
							}
						}
						else if (trgKey != "")
						{
							source = dispAppl.GetSource(trgKey);
						}
					}
				}
				else
				{
					XmlElement trgKeyEl = (XmlElement)appLedEl.SelectSingleNode("IP");
					if (trgKeyEl != null)
					{
						trgKey = trgKeyEl.GetAttribute("AMKey");
					}

					if (trgKey != "")
					{
						source = dispAppl.GetSource(trgKey);
					}
				}

				appLed.LedConditions.FreezeEvents();

				LedCondition ledCond = null;
				if (source != null)
				{
					ledCond = (LedCondition)appLedBuilder.CreateLedCondition(source);
					XmlNode blinkModesNode = appLedEl.SelectSingleNode("AppBlinkModes");
					if (blinkModesNode != null)
					{
						foreach (XmlElement modeEl in blinkModesNode.ChildNodes)
						{
							int oldBlinkID = _oldDisplayMapper.GetBlinkingMode(modeEl.GetAttribute("AssBlinkMode"));
							IBlinkingMode blinkMode = li.GetBlinkingMode(oldBlinkID);
							int state = int.Parse(modeEl.GetAttribute("IPStateValue"));

							bool enabled = modeEl.GetAttribute("Enabled") == "1";
							// A blink mode is applied when it is enabled, or always when the
							// source is not an application item (for example a page). States
							// without a condition mode are skipped.
							if (enabled || !(source is IApplicationItem))
							{
								ILedConditionMode condMode = ledCond.GetBlinkingMode(state);
								if (condMode != null)
								{
									condMode.BlinkingMode = blinkMode;
								}
							}
						}
					}

					appLed.LedConditions.Add(ledCond);
				}
				appLed.LedConditions.UnFreezeEvents();
			}

			dispAppl.ApplicationLeds.UnFreezeEvents();
		}

		#endregion

		#region Folders

		/// <summary>
		/// Creates folders from PageGroups and then orders them for the menu. A group gets a menu
		/// entry only while the count of menu folders is below the display's MaxMenuItems. Menu
		/// folders take their order from the menu reference or from the menu's position in the
		/// file. A Setup folder without a menu gets 1, and other folders without a menu get 255 for
		/// now. After the loop, each 255 is replaced by numbers following the highest menu order.
		/// Groups with IsVirtual = 1 or an unknown folder type create no folder.
		/// </summary>
		private void _parseFolders(DisplayApplication dispAppl)
		{
			int maxFolderID = 0;

			dispAppl.Folders.FreezeEvents();
			XmlNode groupsNode = _displayEl.SelectSingleNode("PageGroups");

			IFoldersInfo folderInfo = dispAppl.Display.FoldersInfo;
			int itemOrder = 1;
            int folderSize = 1;

			int menuItemCount = 0;
			foreach (XmlElement pgEl in groupsNode.ChildNodes)
			{
				string oldFolderID = pgEl.GetAttribute("Key");
				string frlId = this._getFolderId(oldFolderID);
				int fId = 0;

				// Tracks the highest numeric folder id; ids whose part after "F" is not a number
				// do not count.
				if (int.TryParse(frlId.Substring(1), out fId) && fId > maxFolderID)
				{
					maxFolderID = fId;
				}

				string folderName = pgEl.GetAttribute(APD_DISPLAY_NAME);
				// Menu text defaults to the folder name and is replaced when a matching Menu
				// element is found.
				string teamViewMenuText = folderName;
				int orderVal = 1;

				int oldFolderType = _oldDisplayMapper.GetFolderType(pgEl.GetAttribute("GroupType"));

				IFolderType fType = folderInfo.GetFolderType((FolderTypeEnum)oldFolderType);
				if (fType != null)
				{
					int eaLevel = int.Parse(pgEl.GetAttribute("PwdLevel"));
					ILevel accLevel = dispAppl.Display.AccountsInfo.GetLevel(eaLevel);
					int isVirtual = int.Parse(XmlUtility.GetDefaultValue(pgEl.GetAttribute("IsVirtual"), "0"));
					bool associatedMenu = pgEl.HasAttribute("AssociatedMenu") && menuItemCount < dispAppl.Display.FoldersInfo.MaxMenuItems;
					if (associatedMenu)
					{
						string menuId = pgEl.GetAttribute("AssociatedMenu", "");
						string[] menuIdList = menuId.Split('|');
						// The last "|" part of AssociatedMenu, without its first two characters,
						// is parsed and raised by 2. Example: a last part whose digits are 3 gives
						// order 5.
						orderVal = int.Parse(menuIdList[menuIdList.Length - 1].Substring(2)) + 2;
						// Menu elements of all pages in all groups are searched in file order for
						// one whose GblKey equals the whole AssociatedMenu value.
						XmlNodeList menuItems = groupsNode.SelectNodes("PageGroup/Pages/Page/Menus/Menu");
						XmlElement menuItem = null;
						int menuOrder = 0;
						for (; menuOrder < menuItems.Count; menuOrder++)
						{
							XmlElement item = (XmlElement)menuItems[menuOrder];
							string attribute = item.GetAttribute("GblKey");
							if (attribute != null && attribute.Equals(menuId))
							{
								menuItem = (XmlElement)item.SelectSingleNode("UserText");
								break;
							}
						}

						if (menuItem != null)
						{
							teamViewMenuText = menuItem.GetAttribute("Text", "");
							// For non-virtual groups the menu's position wins: the Menu element at
							// position 0 gives order 2, whatever the reference value said.
							if (isVirtual == 0)
							{
								int supposedValue = menuOrder + 2;
								if (supposedValue != orderVal)
								{
									orderVal = supposedValue;
								}
							}
						}

						// itemOrder ends as the highest order given to a menu folder, and the 255
						// placeholders are numbered after it.
						if (orderVal > itemOrder)
						{
							itemOrder = orderVal;
						}
					}
					else
					{
						if (fType.Id == FolderTypeEnum.Setup)
						{
							orderVal = 1;
						}
						else
						{
							// 255 marks folders to be numbered after the loop.
							orderVal = 255;
						}
					}
                    if (isVirtual != 1)
                    {
                        Folder dispFrl = new Folder(folderName, teamViewMenuText, fType, associatedMenu, accLevel, dispAppl);

                        dispFrl.OrderInMenu = orderVal;
                        folderSize++;
                        if (associatedMenu)
                        {
                            // Only folders actually created count towards MaxMenuItems, because
                            // the counter is increased here.
                            int nameId = ((ApplicationLanguageSet)dispAppl.Languages).AddTextAndGetIndex(teamViewMenuText, dispAppl);
                            dispFrl.SetMenuNameUTId(nameId);
                            menuItemCount++;
                        }

                        // A folder without a menu text id gets its folder name registered as the
                        // text instead, and its MenuName is cleared.
                        if (dispFrl.MenuNameUTId == 0)
                        {
                            int nameId = ((ApplicationLanguageSet)dispAppl.Languages).AddTextAndGetIndex(folderName, dispAppl);
                            dispFrl.SetMenuNameUTId(nameId);
                            dispFrl.MenuName = "";
                        }

                        dispFrl.ID = frlId;

                        dispAppl.Folders.Add(dispFrl);

                        XmlNode ltInactKeysNode = pgEl.SelectSingleNode("InactiveKeys");
                        if (ltInactKeysNode != null)
                        {
                            string lockedBtns = "";

                            // Each attribute of InactiveKeys holds one old button key; mapped ids
                            // are joined with "+" like button combinations, so at least one
                            // attribute is expected.
                            foreach (XmlAttribute keyAtt in ltInactKeysNode.Attributes)
                            {
                                string oldButtonId = keyAtt.Value;
                                int newButtonId = _oldDisplayMapper.GetButton(oldButtonId);

                                lockedBtns += newButtonId + "+";
                            }
                            dispFrl.SetInactiveBtns(((ButtonsInfo)dispAppl.Display.ButtonsInfo).GetButtons(lockedBtns.Substring(0, lockedBtns.Length - 1)));
                        }

                        // Scheduler folders get no pages here; their content comes from
                        // _parseSchedulers.
                        if (dispFrl.Type.Id != FolderTypeEnum.Schedulers)
                        {
                            _parsePages(dispFrl, pgEl, dispAppl);
                        }
                    }
				}
			}

            dispAppl.SetNextFolderID(maxFolderID + 1);
			// Example: if the highest menu order is 4, the folders marked 255 get 5, 6, 7 and so
			// on, in the order they sit in the folder collection.
			int oldFolderId = itemOrder + 1;

			foreach (IFolder folder in dispAppl.Folders)
			{
				if (folder.OrderInMenu == 255)
				{
					folder.OrderInMenu = oldFolderId++;
				}
			}
			SortFolders(dispAppl.Folders);

			dispAppl.Folders.UnFreezeEvents();
		}

		/// <summary>
		/// Turns an old group key into a folder id. The first two characters are dropped; when the
		/// rest is a number it is raised by one and prefixed with "F", so a rest of 4 gives "F5".
		/// Otherwise "F" is put before the whole key. Keys shorter than two characters make
		/// Substring throw.
		/// </summary>
		private string _getFolderId(string key)
		{
			string frlId = "";
			int intKey = 0;
			if (int.TryParse(key.Substring(2), out intKey))
			{
				intKey += 1;
				frlId = "F" + intKey;
			}
			else
			{
				frlId = "F" + key;
			}
			return frlId;
		}

		/// <summary>
		/// Builds one enable condition per page group that has an IP element. The states whose
		/// UserTexts entry is enabled are collected, and the condition is linked to the folder with
		/// the same derived id. Because it looks folders up, it must run after _parseFolders.
		/// </summary>
		private void _parseEnableConditions(DisplayApplication dispAppl)
		{
			dispAppl.EnableConditions.FreezeEvents();
			IEnableConditionBuilder builder = dispAppl.BuildersPool.GetBuilder<IEnableConditionBuilder>();

			XmlNode groupsNode = _displayEl.SelectSingleNode("PageGroups");

			foreach (XmlElement pgEl in groupsNode.ChildNodes)
			{
				string oldFolderID = pgEl.GetAttribute("Key");
				string frlId = this._getFolderId(oldFolderID);
				XmlElement ipEl = (XmlElement)pgEl.SelectSingleNode("IP");
				if (ipEl != null)
				{
					string refItemName = ipEl.GetAttribute("RefItemName");
					string trgKey = ipEl.GetAttribute("AMKey");
					IApplicationItem item = dispAppl.GetApplicationItem(trgKey);
					// The item's type is cast to IEnumType below, so the referenced item must have
					// an enumerated type.
					EnableCondition eCond = (EnableCondition)builder.CreateEnableCondition(item);

					XmlNode textsNode = ipEl.SelectSingleNode("UserTexts");
					ObservableSet<IState> states = new ObservableSet<IState>();
					foreach (XmlElement textEl in textsNode.ChildNodes)
					{
						int intState = int.Parse(textEl.GetAttribute("Value"));
						bool enabled = textEl.GetAttribute("Enabled") == "1";
						if (enabled)
						{
							IState state = ((IEnumType)item.Type).States.GetStateByValue(intState);
							states.Add(state);
						}
					}
					eCond.States = states;
					IFolder associatedFolder = dispAppl.GetApplicationFolder(frlId);
					eCond.RelatedFolder = associatedFolder;
					eCond.Name = refItemName;
					dispAppl.EnableConditions.Add(eCond);
				}
			}
			dispAppl.EnableConditions.UnFreezeEvents();
		}

		#region UoM

		/// <summary>
		/// The statistic analyzer picks the primary and secondary measure systems from the old
		/// data; the returned dictionary must hold both keys, or the indexer throws.
		/// </summary>
		private void _parseUoMSystems(DisplayApplication dispAppl)
		{
			OldApdStatisticAnalyzer statisticAnal = new OldApdStatisticAnalyzer(_displayEl, _oldDisplayMapper);

			IDictionary<NumericRepresentations, eMeasureSystem> sysDict = statisticAnal.GetUoMSystems();
			eMeasureSystem primarySys = sysDict[NumericRepresentations.Primary];
			eMeasureSystem secondarySys = sysDict[NumericRepresentations.Secondary];

			dispAppl.SelectedUoMSystems.Add(primarySys);
			dispAppl.SelectedUoMSystems.Add(secondarySys);
			// Only Primary is set here; both systems are added to the selected set.
			dispAppl.Primary = primarySys;
		}

		#endregion

		#region Pages

		/// <summary>
		/// Creates the pages of one folder. Page ids are "P" plus the page's position in the Pages
		/// element, counted even for pages skipped for an unknown type. The next page id is
		/// therefore one past the number of page elements. Events on the page set are frozen while
		/// pages are added.
		/// </summary>
		private void _parsePages(Folder folder, XmlElement folderEl, DisplayApplication dispApp)
		{
			int maxPageID = 0;

            folder.Pages.FreezeEvents();

            PagesInfo pInfo = (PagesInfo)dispApp.Display.PagesInfo;
			XmlNode pagesNode = folderEl.SelectSingleNode("Pages");
			int pgCount = 1;
			FolderBuilder folderBuilder = (FolderBuilder)dispApp.BuildersPool.GetBuilder<IFolderBuilder>();
			foreach (XmlElement pEl in pagesNode.ChildNodes)
			{
				string pgId = "P" + pgCount++;

				// Example: the third page element gets id "P3" and raises maxPageID to 3, even if
				// earlier pages were skipped.
				int parsedPID = int.Parse(pgId.Substring(1));
				if (parsedPID > maxPageID)
				{
					maxPageID = parsedPID;
				}

				int pType = _oldDisplayMapper.GetPageType(pEl.GetAttribute("PageType"));
				IPageType pageType = pInfo.GetPageType((PageTypeEnum)pType);

				if (pageType != null)
				{
					string entryStateStr = pEl.GetAttribute("EntryState");
					int eStateID = -1;
					IState entryState = null;

					if (entryStateStr != "")
					{
						// Any exception from the entry state lookup is ignored, and the page
						// type's default entry state is used.
						try
						{
							eStateID = _oldDisplayMapper.GetEntryState(entryStateStr);
							entryState = pInfo.GetEntryState(eStateID);
						}
						catch { }
					}

					if (entryState == null)
					{
						entryState = pageType.DefaultEntryState;
					}

					string pName = pEl.GetAttribute(APD_DISPLAY_NAME);
					int timeOut = int.Parse(pEl.GetAttribute("Timeout"));
					// The timeout in the file is replaced by the closest timeout the display
					// supports.
					ITimeout timeout = pInfo.GetNearestTimeout(timeOut);

					Page dPage = folderBuilder.CreatePage(pName, pageType, entryState, timeout);
					// Only virtual pages register their name as a user text.
					if (dPage.IsVirtual)
					{
						int nameId = ((ApplicationLanguageSet)dispApp.Languages).AddTextAndGetIndex(pName, dispApp);
						dPage.SetNameUTId(nameId);
					}
					dPage.ID = pgId;

					folder.Pages.Add(dPage);
					// The page is added to the folder before its points are parsed, and each
					// page's points are read right after it.
					dPage.SetFolder(folder);
					_parsePoints(dispApp, dPage, pEl);
				}
			}
			folder.SetNextPageID(maxPageID + 1);

			folder.Pages.UnFreezeEvents();
		}

		/// <summary>
		/// Creates the points of one page from InfoPoints. Unknown types and the UpDown, LongDate
		/// and LongTime types are skipped. Control point types need a resolvable item and are
		/// skipped when the synchronizer marks them for removal. Each case of the switch builds a
		/// data point and a point. A point is added to the page only when both exist, and it then
		/// gets its label text, a valid location, change handlers and an updated last used row.
		/// </summary>
		private void _parsePoints(DisplayApplication dispApp, Page page, XmlElement pageEl)
		{
            PointsInfo pInfo = (PointsInfo)dispApp.Display.PointsInfo;
			XmlNode iPsNode = pageEl.SelectSingleNode("InfoPoints");

            if (iPsNode == null)
            {
                return;
            }

            page.Points.FreezeEvents();

            IPointsBuilder pBuilder = dispApp.BuildersPool.GetBuilder<IPointsBuilder>();
            int maxPtLength = dispApp.Display.PointsInfo.MaxPointLength;
			int maxValLength = dispApp.Display.PointsInfo.MaxValueLength;
			foreach (XmlElement ipEl in iPsNode.ChildNodes)
			{
				InfoPoint point = null;
				DataPoint dataPoint = null;

				int oldPtType = _oldDisplayMapper.GetPointType(ipEl.GetAttribute("IPType"));
				IPointType pType = pInfo.GetPointType((PointTypeEnum)oldPtType);

                if (pType != null && pType.Id != PointTypeEnum.UpDown && pType.Id != PointTypeEnum.LongDate && pType.Id != PointTypeEnum.LongTime)
                {
                    XmlElement labelEl = (XmlElement)ipEl.SelectSingleNode("UserText");
                    string labVal = labelEl.GetAttribute("Text");
                    Location labLoc = _getLocation(labelEl, dispApp);

                    // The value position defaults to the primary conversion function's position;
                    // several cases overwrite it.
                    XmlElement valEl = (XmlElement)ipEl.SelectSingleNode("Primary/AssConvFunction");
                    Location valLoc = new Location();
                    if (valEl != null)
                    {
                        valLoc = _getLocation(valEl, dispApp);
                    }

                    string stKey = labelEl.GetAttribute("STKey");
                    int stID = int.Parse(stKey.Substring(1));
                    stID++;

                    bool readOnly = true;
                    IApplicationItem appItem = null;
                    ILevel accLevel = null;
                    int typeId = -1;
                    bool isDisplayWritable = true;

                    // Only control point types read ReadOnly, AMKey and PwdLevel here; an item key
                    // that cannot be resolved drops the point.
                    if (PointsInfo.IsControlPoint(pType.Id))
                    {
                        readOnly = ipEl.GetAttribute("ReadOnly") == "1";
                        string trgKey = ipEl.GetAttribute("AMKey");
                        appItem = _cntrApp.GetItemFromKey(trgKey);
                        if (appItem == null)
                        {
                            continue;
                        }
                        isDisplayWritable = !appItem.ReadOnly;
                        int ltPwdLevel = int.Parse(ipEl.GetAttribute("PwdLevel"));
                        accLevel = dispApp.Display.AccountsInfo.GetLevel(ltPwdLevel);
                        typeId = appItem.Type.NumericID;

                        if (DisplayApplicationSynchronizer.IsInfoPointToRemove(appItem, typeId))
                        {
                            continue;
                        }
                    }

                    switch (pType.Id)
                    {
                        // Preference points: the old preference key is mapped, the preference is
                        // marked in use, and each UserTexts entry sets a status's selection and
                        // name text.
                        case PointTypeEnum.Preference:
                            {
                                int level = int.Parse(ipEl.GetAttribute("PwdLevel"));
                                accLevel = dispApp.Display.AccountsInfo.GetLevel(level);

                                int pvKey = _oldDisplayMapper.GetPreference(ipEl.GetAttribute("PvKey"));

                                IPreference pref = ((PreferencePointType)pType).GetPreference(pvKey);
                                if (pref == null)
                                {
                                    continue;
                                }
                                ((Preference)pref).InUse = true;
                                dataPoint = (PreferenceDataPoint)pBuilder.CreateDataPoint(pref);
                                PreferenceDataPoint prefDataPoint = (PreferenceDataPoint)dataPoint;
                                prefDataPoint.PasswordLevel = accLevel;
                                XmlNode textsNode = ipEl.SelectSingleNode("UserTexts");
                                foreach (XmlElement textEl in textsNode.ChildNodes)
                                {
                                    // The value position ends as the position of the last
                                    // UserTexts entry.
                                    valLoc = _getLocation(textEl, dispApp);

                                    int enumInt = int.Parse(textEl.GetAttribute("Value"));
                                    bool enabled = textEl.GetAttribute("Enabled") == "1";
                                    IEnumStatus status = null;
                                    status = prefDataPoint.GetStatusFromId(enumInt);
									status.IsSelected = enabled;

                                    string statusText = textEl.GetAttribute("Text");
									int nameId = ((ApplicationLanguageSet)dispApp.Languages).AddTextAndGetIndex(statusText, dispApp);
									((LogicStatus)status).SetNameUTId(nameId);

                                    if (status is ILanguagePreferenceStatus)
                                    {
                                        XmlElement ltStEl;
                                        // The status key with "ST" replaced by "STB" names the
                                        // matching StringTable. A language is assigned to the
                                        // status only when that table is enabled.
                                        string stId = textEl.GetAttribute("Key").Replace("ST", "STB");
                                        ltStEl = (XmlElement)_displayEl.SelectSingleNode("StringTables/StringTable[@Key='" + stId + "']");
                                        bool brIsActive = ltStEl.GetAttribute("Enabled") == "1";
                                        string langId = ltStEl.GetAttribute("Language");
                                        if (brIsActive)
                                        {
                                            ((ILanguagePreferenceStatus)status).AssociatedLanguage = langId;
                                        }
                                    }
                                }
                                if (prefDataPoint is ILanguagePreferenceDataPoint)
                                {
                                    ((LanguagePreferenceDataPoint)prefDataPoint).CompactStates();
                                }
                                point = new PreferencePoint(pType, labLoc, maxPtLength, maxValLength, (IDataPoint)dataPoint);
								((LocalizedLabel)point.PointValueLabel).CurrentLocation = valLoc;
                            }
                            break;
                        // Switch points bind to a system variable mapped from AssSV, with edit
                        // limits from EditMin and EditMax; the value label is placed at the label
                        // position.
                        case PointTypeEnum.Switch:
                            {
                                int level = int.Parse(ipEl.GetAttribute("PwdLevel"));
                                accLevel = dispApp.Display.AccountsInfo.GetLevel(level);

                                int editMin = int.Parse(ipEl.GetAttribute("EditMin"));
                                int editMax = int.Parse(ipEl.GetAttribute("EditMax"));

                                int svID = _oldDisplayMapper.GetSystemVariable(ipEl.GetAttribute("AssSV"));

                                ISystem sysType = ((SystemPointType)pType).GetSystem(svID);
                                if (sysType == null)
                                {
                                    continue;
                                }
                                ((SystemItem)sysType).InUse = true;
                                dataPoint = (SystemDataPoint)pBuilder.CreateDataPoint(sysType);
                                SystemDataPoint sysDataPoint = (SystemDataPoint)dataPoint;
                                sysDataPoint.PasswordLevel = accLevel;
                                sysDataPoint.Min = editMin;
                                sysDataPoint.Max = editMax;
                                point = new SystemPoint(pType, labLoc, maxPtLength, maxValLength, (IDataPoint)dataPoint);
                                ((LocalizedLabel)point.PointValueLabel).CurrentLocation = labLoc;
                            }
                            break;
						// Free text points use the label text itself as data.
						case PointTypeEnum.FreeText:
                            {
                                dataPoint = (DataPoint)pBuilder.CreateDataPoint(labVal);
                                point = new TextPoint(pType, labLoc, maxPtLength, dataPoint);
                            }
                            break;
                        case PointTypeEnum.ShortDate:
                        case PointTypeEnum.ShortTime:
                            {
                                IDateTimePointType dateType = (IDateTimePointType)pType;
                                dataPoint = (DateTimeDataPoint)pBuilder.CreateDataPoint(dateType);
                                DateTimeDataPoint dateDataPoint = (DateTimeDataPoint)dataPoint;
                                XmlElement sparEl = (XmlElement)ipEl.SelectSingleNode("UserText");
                                // A date or time section is read-only when its UserText has
                                // Enabled = "0".
                                bool sectionRead = sparEl.GetAttribute("Enabled") == "0";

                                int sepId = _oldDisplayMapper.GetSeparator(ipEl.GetAttribute("Separator"));
                                int formatId = _oldDisplayMapper.GetFormat(ipEl.GetAttribute("Format"));

                                // A separator or format the mapper does not know comes back as -1,
                                // and the point is dropped.
                                if (sepId == -1 || formatId == -1)
                                {
                                    continue;
                                }


                                dateDataPoint.SeparatorID = sepId;
                                dateDataPoint.FormatID = formatId;
                                dateDataPoint.ReadOnly = sectionRead;

                                // The value sits on the label's row, at the element's one-based X
                                // converted to zero-based.
                                valLoc = new Location(int.Parse(ipEl.GetAttribute("X")) - 1, labLoc.Y);
                                point = new DateTimePoint(pType, labLoc, maxPtLength, maxValLength, dateDataPoint);
								((LocalizedLabel)point.PointValueLabel).CurrentLocation = valLoc;
                            }
                            break;
                        // Enumerated points: all statuses are first unselected, then each
                        // UserTexts entry selects its status and registers its text, passing the
                        // selection flag to the text store.
                        case PointTypeEnum.Enumerated:
                            {
                                if (!(appItem.Type is IEnumType))
                                {
                                    continue;
                                }

                                dataPoint = (EnumDataPoint)pBuilder.CreateDataPoint(appItem);
                                EnumDataPoint enumDataPoint = (EnumDataPoint)dataPoint;
                                enumDataPoint.IsDisplayWritable = isDisplayWritable;
                                enumDataPoint.PasswordLevel = accLevel;
                                enumDataPoint.ReadOnly = readOnly;
                                enumDataPoint.SetStatusesSelection(false);

                                XmlNode textsNode = ipEl.SelectSingleNode("UserTexts");
                                foreach (XmlElement textEl in textsNode.ChildNodes)
                                {
                                    valLoc = _getLocation(textEl, dispApp);

                                    int enumInt = int.Parse(textEl.GetAttribute("Value"));
                                    IEnumStatus status = enumDataPoint.GetStatusFromId(enumInt);
                                    if (status != null)
                                    {
                                        status.IsSelected = textEl.GetAttribute("Enabled") == "1";
                                        string value = textEl.GetAttribute("Text");


                                        int nameId = ((ApplicationLanguageSet)dispApp.Languages).AddTextAndGetIndex(value, dispApp, status.IsSelected);
                                        ((LogicStatus)status).SetNameUTId(nameId);
                                    }
                                }
                                dispApp.IncCounter(pType);
                                point = new EnumPoint(pType, labLoc, maxPtLength, maxValLength, dataPoint);
								((LocalizedLabel)point.PointValueLabel).CurrentLocation = valLoc;
                            }
                            break;
                        case PointTypeEnum.UnsignedValue:
                        case PointTypeEnum.SignedValue:
                        case PointTypeEnum.Speed:
                        case PointTypeEnum.NumericText:
                            {
                                XmlElement uoMEl;
                                uoMEl = (XmlElement)ipEl.SelectSingleNode("Primary/AssConvFunction/UserText");
                                Location uoMLoc = _getLocation(uoMEl, dispApp);

                                XmlElement uoMAssEl;
                                uoMAssEl = (XmlElement)ipEl.SelectSingleNode("Primary/AssConvFunction");

                                int txtX = 0;

                                // On displays of category ACV the value x stays 0; elsewhere X
                                // from the conversion function is used, and a value above 0 is
                                // made zero-based.
                                if (dispApp.Display.Category != DisplayCategoryEnum.ACV)
                                {
                                    txtX = int.Parse(XmlUtility.GetDefaultValue(uoMAssEl.GetAttribute("X"), "0"));
                                }

                                if (txtX > 0)
                                {
                                    valLoc = new Location(txtX - 1, labLoc.Y);
                                }
                                else
                                {
                                    valLoc = new Location(txtX, labLoc.Y);
                                }
                                // The unit label keeps its own column but moves to the value's
                                // row.
                                uoMLoc = new Location(uoMLoc.X, valLoc.Y);
                                XmlElement invalTextEl = (XmlElement)ipEl.SelectSingleNode("InvalidText/UserText");
                                int invalTextKey = int.Parse(invalTextEl.GetAttribute("STKey").Substring(1));
                                invalTextKey += 1;
                                string invalText = invalTextEl.GetAttribute("Text");
                                // Invalid values are sent only when HideInvalid is "0"; any other
                                // value, or a missing attribute, hides them.
                                bool sendInvalid = ipEl.GetAttribute("HideInvalid") == "0";

                                XmlElement valueConvFnEl;
                                valueConvFnEl = (XmlElement)ipEl.SelectSingleNode("Primary/AssConvFunction");

                                int datasize;
                                datasize = int.Parse(valueConvFnEl.GetAttribute("TotValueSize"));

                                double validityRangeMax;
                                // FixDecimal adjusts the decimal text of EditMax and EditMin
                                // before double.Parse.
                                validityRangeMax = double.Parse(BaseConverter.FixDecimal(ipEl.GetAttribute("EditMax")));
                                double validityRangeMin;
                                validityRangeMin = double.Parse(BaseConverter.FixDecimal(ipEl.GetAttribute("EditMin")));

                                INumericType baseUoM = null;
                                if (appItem != null)
                                {
                                    baseUoM = ((IItem)appItem).Type as INumericType;
                                }
                                // The item type's default unit is the base unit; both
                                // representations convert the validity range from it.
                                IBaseUnit baseUnit = baseUoM.UnitsOfMeasures[eMeasureSystem.Default].Unit;

                                dataPoint = (NumericDataPoint)pBuilder.CreateDataPoint(appItem);
                                if (dataPoint == null)
                                {
                                    continue;
                                }
                                NumericDataPoint numDatapoint = dataPoint as NumericDataPoint;
                                numDatapoint.IsDisplayWritable = isDisplayWritable;
                                numDatapoint.PasswordLevel = accLevel;
                                numDatapoint.SetValidityRange(validityRangeMin, validityRangeMax);
                                int invalText_id = ((ApplicationLanguageSet)dispApp.Languages).AddTextAndGetIndex(invalText, dispApp);
                                numDatapoint.SetInvalidLabelID(invalText_id);
                                numDatapoint.SendInvalid = sendInvalid;

                                ObservableSet<INumericRepresentation> numericReprs = new ObservableSet<INumericRepresentation>();

                                // The primary representation is marked selected and the secondary
                                // is not; both are built from the same base range.
                                numericReprs.Add(_getNumericRepresentation(dispApp, pType, validityRangeMin, validityRangeMax, baseUoM, valueConvFnEl, dispApp.Primary, true, baseUnit));
                                XmlElement secondaryEl = (XmlElement)ipEl.SelectSingleNode("Secondary/AssConvFunction");

                                numericReprs.Add(_getNumericRepresentation(dispApp, pType, validityRangeMin, validityRangeMax, baseUoM, secondaryEl, dispApp.Secondary, false, baseUnit));
                                numDatapoint.SetRepresentations(numericReprs);
                                numDatapoint.DataSize = datasize;
                                numDatapoint.ReadOnly = readOnly;

                                dispApp.IncCounter(pType);
                                point = new NumericPoint(pType, labLoc, maxPtLength, dispApp.Display.PointsInfo.MaxDatasize, (IDataPoint)dataPoint);
                                NumericPoint numPoint = point as NumericPoint;
                                ((LocalizedLabel)numPoint.UoMLabel).CurrentLocation = uoMLoc;
                                ((LocalizedLabel)numPoint.PointValueLabel).CurrentLocation = valLoc;
                            }
                            break;
                        // These types give no point and no data point, so nothing is added for
                        // them.
                        case PointTypeEnum.Panel:
                            {
                                break;
                            }
                        case PointTypeEnum.SetOnOff:
                            {
                                break;
                            }
                        case PointTypeEnum.LongDate:
                            {
                                break;
                            }
                        case PointTypeEnum.LongTime:
                            {
                                break;
                            }
                        case PointTypeEnum.UpDown:
                            {
                                break;
                            }
                    }

                    if (dataPoint != null && point != null)
                    {
                        // The label text is registered only for points that are kept, so skipped
                        // points add no label texts.
                        int lbKey = ((ApplicationLanguageSet)dispApp.Languages).AddTextAndGetIndex(labVal, dispApp);
                        dataPoint.SetLabelUTId(lbKey);
                        page.Points.Add(point);
						page.SetValidPointLocation(point);

						if (point.CanBeReplaced)
						{
							point.PointReplaced += new EventHandler<NotifyCollectionEventArgs>(page.Page_PointReplaced);
						}
                        point.PointChanged += new EventHandler<NotifyCollectionEventArgs>(page.Page_PointChanged);

                        // LastUsedRow only grows; the row of this point's label raises it when
                        // that row is lower down.
                        int lastUsedRowFromPoint = point.PointLabel.CurrentLocation.Y;

                        if (lastUsedRowFromPoint > page.LastUsedRow)
                        {
                            page.LastUsedRow = lastUsedRowFromPoint;
                        }
                    }
                }
            }

            page.Points.UnFreezeEvents();
        }

        /// <summary>
        /// Turns one-based x/y attributes into a zero-based Location; 0 or a missing value stays 0.
        /// A lowercase "x" is read first and "X" only when "x" is absent. On ACV displays x is
        /// always 0. Example: x = "5", y = "2" gives (4, 1).
        /// </summary>
        private Location _getLocation(XmlElement pLabelEl, DisplayApplication dispApp)
        {
            int y = int.Parse(XmlUtility.GetDefaultValue(pLabelEl.GetAttribute("y"), "0"));
            if (y > 0)
            {
                y--;
            }

            int x = 0;

			string xString = "0";

			if (pLabelEl.HasAttribute("x"))
			{
				xString = XmlUtility.GetDefaultValue(pLabelEl.GetAttribute("x"), "0");
			}
			else
			{
				xString = XmlUtility.GetDefaultValue(pLabelEl.GetAttribute("X"), "0");
			}

            if (dispApp.Display.Category != DisplayCategoryEnum.ACV)
            {
                x = int.Parse(xString);
            }

            if (x > 0)
            {
                x--;
            }

            return new Location(x, y);
        }

		/// <summary>
		/// Builds one numeric representation for a measure system. The conversion key
		/// "ConvFnParentKey+ConvFnKey" is mapped to a unit id. If that conversion supports the
		/// system, decimals come from the file (limited to the display maximum), and the unit is
		/// the compatible one with that id, falling back to the type's unit for the system.
		/// Otherwise the range, decimals and default unit come from the display limits for the
		/// type. In both cases the unit label is registered as a text.
		/// </summary>
		private INumericRepresentation _getNumericRepresentation(DisplayApplication dispApp, IPointType pointType, double min, double max, INumericType numType, XmlElement el, eMeasureSystem mSys, bool selected, IBaseUnit baseUnit)
		{
			NumericRepresentation rep = null;

			string conversionKey = el.GetAttribute("ConvFnParentKey") + "+" + el.GetAttribute("ConvFnKey");
			int conv = _oldDisplayMapper.GetConversionFunction(conversionKey);

			IList<eMeasureSystem> measureSystems = UoMManager.GetInstance().GetMeasurementSystem(numType.NumericID, conv);
			if (measureSystems.Contains(mSys))
			{
				int decPlaces = int.Parse(el.GetAttribute("DecimalPlaces"));
				int maxDecimals = ((PointsInfo)dispApp.Display.PointsInfo).GetMaxDecimals(numType);

				// Example: 4 decimal places in the file with a display maximum of 2 are stored as
				// 2.
				if (decPlaces > maxDecimals)
				{
					decPlaces = maxDecimals;
				}

				XmlElement numRepTextEl = (XmlElement)el.SelectSingleNode("UserText");
				int numRepTextId = int.Parse(numRepTextEl.GetAttribute("STKey").Substring(1));
				numRepTextId++;
				string uoMLabel = numRepTextEl.GetAttribute("Text");

				List<ISystemUoM> sysUoMs = UoMManager.GetInstance().GetCompatibleUoMList(numType)[mSys];
				ISystemUoM sysUoM = sysUoMs.Find(s => s.UnitID == conv);
				if (sysUoM == null)
				{
					sysUoM = numType.UnitsOfMeasures[mSys];
				}

				// The base-unit validity range is converted into the chosen unit, so each
				// representation holds limits in its own unit.
				double validityRangeMin = UoMManager.GetInstance().Convert(min, baseUnit, sysUoM.Unit);
				double validityRangeMax = UoMManager.GetInstance().Convert(max, baseUnit, sysUoM.Unit);

				rep = new NumericRepresentation(mSys, uoMLabel, validityRangeMin, validityRangeMax, decPlaces, dispApp.Display.PointsInfo.MaxDatasize, sysUoM, pointType.Id, dispApp);
			}
			else
			{
				PointsInfo pInfo = (PointsInfo)dispApp.Display.PointsInfo;
				max = pInfo.GetMax(numType);
				min = pInfo.GetMin(numType);
				int decPlaces = pInfo.GetMaxDecimals(numType);
				IBaseUnit sysUoM = numType.UnitsOfMeasures[eMeasureSystem.Default].Unit;
				PointsBuilder ptBuilder = (PointsBuilder)dispApp.BuildersPool.GetBuilder<IPointsBuilder>();
				rep = ptBuilder.BuildNumericRepresentation(numType, mSys, sysUoM, min, max, decPlaces, pInfo.MaxDatasize);
			}

			int repId = ((ApplicationLanguageSet)dispApp.Languages).AddTextAndGetIndex(rep.UoMLabel, dispApp);
			rep.SetUomLabelId(repId);
			rep.IsSelected = selected;
			return rep;
		}

		#endregion

		#region Events

		/// <summary>
		/// Rebuilds the application's logic events from the Events element. The event list is
		/// replaced even when that element is missing, which leaves it empty. Each entry refers to
		/// a control-application event by index. Out-of-limit events and missing events are
		/// skipped. Statuses are made for the event's enabled states and get their texts from
		/// matching UserTexts values.
		/// </summary>
		private void _parseEvents(DisplayApplication dispApp)
		{
			XmlNode appEventsNode = _displayEl.SelectSingleNode("Events");
			dispApp.ApplicationLogicEvents = new ObservableSet<IApplicationLogicEvent>();
			if (appEventsNode != null)
			{
				dispApp.ApplicationLogicEvents.FreezeEvents();

				foreach (XmlElement logicEventEl in appEventsNode.ChildNodes)
				{
					string keyCode = logicEventEl.GetAttribute("AMKey");
					// The index is the AMKey's numeric part minus one, so a key with numeric part
					// 3 reads event index 2.
					int id = int.Parse(keyCode.Substring(1)) - 1;

					ILogicEvent logicEvent = dispApp.ControlApplication.Events[id] as ILogicEvent;
					if ((logicEvent != null && logicEvent.Type != eEventType.OutOfLimit))
					{
						bool isAckRequired = logicEvent.AckRequired;
						int lvlId = 0;

						// PwdLevel is read only for events that need acknowledgement; others use
						// level 0.
						if (isAckRequired)
						{
							lvlId = int.Parse(logicEventEl.GetAttribute("PwdLevel"));
						}

						ILevel accessLevel = dispApp.Display.AccountsInfo.GetLevel(lvlId);

						bool sendUI = logicEvent.SendUI;

						XmlElement displayTextEl = (XmlElement)logicEventEl.SelectSingleNode("UserText");

						string textToShow = displayTextEl.GetAttribute("Text");

						int ltDisplayMode = int.Parse(logicEventEl.GetAttribute("DisplayMode"));
						EventsDisplayMode displayMode = (EventsDisplayMode)ltDisplayMode;

						int ltPriority = int.Parse(logicEventEl.GetAttribute("AlarmPriority"));
						ILevel priority = dispApp.Display.EventsInfo.GetPriority(ltPriority);

						ObservableSet<IUserText> eventStatuses = new ObservableSet<IUserText>();

						foreach (ILogicEventState state in logicEvent.States)
						{
							if (state.IsEnabled)
							{
								IUserText appEvStatus = new ApplicationEventStatus(state, dispApp);
								eventStatuses.Add(appEvStatus);
							}
						}

						XmlNode textsNode = logicEventEl.SelectSingleNode("UserTexts");
						foreach (XmlElement textEl in textsNode.ChildNodes)
						{
							int stateId = int.Parse(textEl.GetAttribute("Value"));
							string stateText = textEl.GetAttribute("Text");
							// Texts are matched to statuses by state id; texts for disabled or
							// unknown states are ignored.
							IUserText appEventStatus = eventStatuses.Find(t => ((ApplicationEventStatus)t).Id == stateId);
							if (appEventStatus != null)
							{
								appEventStatus.Text = stateText;
							}
						}

						ApplicationLogicEvent appLogicEvent = new ApplicationLogicEvent(textToShow, isAckRequired, 0, sendUI, displayMode, accessLevel, priority, eventStatuses, dispApp);

						appLogicEvent.RelatedEvent = logicEvent;
						dispApp.ApplicationLogicEvents.Add(appLogicEvent);
					}
				}

				dispApp.ApplicationLogicEvents.UnFreezeEvents();
			}
		}

		#endregion

		#region Schedulers

		/// <summary>
		/// First builds every scheduler for the application, then applies the old settings to the
		/// schedulers found by DisplayKey and SNVTType. The scheduler type picks the page type, and
		/// the page type's firmware code plus 5 is the PageType value used to find the IP element
		/// under the SCHED page group with the matching SchedulerKey. That element supplies the
		/// active flag, edit and view levels and the display name.
		/// </summary>
		private void _parseSchedulers(DisplayApplication dispApp)
		{
			SchedulerBuilder scBuilder = new SchedulerBuilder(dispApp);
			scBuilder.BuildSchedulers();

			XmlNode schedsNode = _displayEl.SelectSingleNode("Schedulers");

			if (schedsNode != null)
			{
				foreach (XmlElement scEl in schedsNode.ChildNodes)
				{
					string trgKey = scEl.GetAttribute("DisplayKey");
					int type = int.Parse(scEl.GetAttribute("SNVTType"));

					ApplicationScheduler appScheduler = (ApplicationScheduler)dispApp.SchedulersContainer.GetScheduler(trgKey, type);
					if (appScheduler != null)
					{
						eSchedulerType schType = appScheduler.ReferencedItem.Type.TypeInfo.SchedulerType;

						IPageType pType = null;
                        IPagesInfo faInfo = dispApp.Display.PagesInfo;

						string sKey = scEl.GetAttribute("Key");
						// Day and set schedulers use BasicScheduler2; week and boolean-select
						// schedulers use WeeklyScheduler; every other type uses BasicScheduler1.
						switch (schType)
						{
                            case eSchedulerType.xDate_yTime_byDay:
                            case eSchedulerType.xDate_yTime_bySet:
                            {
                                pType = faInfo.GetPageType(PageTypeEnum.BasicScheduler2);
                            } break;
							case eSchedulerType.xDate_yTime_byWeek:
                            {
                                pType = faInfo.GetPageType(PageTypeEnum.WeeklyScheduler);
                            } break;
							case eSchedulerType.BoolSelect:
                            {
                                pType = faInfo.GetPageType(PageTypeEnum.WeeklyScheduler);
                            } break;
							default:
                            {
                                pType = faInfo.GetPageType(PageTypeEnum.BasicScheduler1);
                            } break;
						}

						int pageNum = ((PageType)pType).FirmwareCode + 5;
						XmlElement ipEl = (XmlElement)_displayEl.SelectSingleNode("PageGroups/PageGroup[@GblKey='SCHED']/Pages/Page[@PageType='" + pageNum + "']/InfoPoints/IP[@SchedulerKey='" + sKey + "']");

						// A scheduler is active unless Enabled is exactly "0", so a missing
						// attribute also makes it active.
						bool isActive = ipEl.GetAttribute("Enabled") != "0";
						int edtPwdLevel = int.Parse(ipEl.GetAttribute("EditPwdLevel"));
						ILevel edtAccessLevel = dispApp.Display.AccountsInfo.GetLevel(edtPwdLevel);
						int lookPwdLevel = int.Parse(ipEl.GetAttribute("ViewPwdLevel"));
						ILevel lookAccessLevel = dispApp.Display.AccountsInfo.GetLevel(lookPwdLevel);
						XmlElement ulTextEl = (XmlElement)ipEl.SelectSingleNode("UserText");
						string userText = ulTextEl.GetAttribute("Text");

						appScheduler.IsActive = isActive;
						appScheduler.EditPasswordLevel = edtAccessLevel;
						appScheduler.ViewPasswordLevel = lookAccessLevel;
						appScheduler.DisplayName = userText;
					}
				}
			}
		}

		#endregion
	}

	#endregion
}
