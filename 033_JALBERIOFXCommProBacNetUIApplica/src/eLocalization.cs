/*
 * Assigns a fixed integer to each text key, grouped into settings, network and router parameters,
 * priority array menu entries, discovery, download and upload progress, session commands, menu bar
 * items and template dialogs. Every member has an explicit value, and the values run from 0 to 217
 * with no gaps or repeats. Moving a line therefore keeps its number, and a new key should take
 * 218.
 */
namespace JALBERIO.FXCommProBacNet.UI.Application
{
   public enum eLocalization
   {
      // Settings
      KEY_SETTINGS = 0,
      KEY_INVALID_LOCAL_SETTINGS = 1,
      /// <summary>
      /// Keys 2 to 5 come in pairs of an -ING form and a plain form, one pair for network scanning
      /// and one for profile exploring.
      /// </summary>
      KEY_NETWORK_SCANNING = 2,
      KEY_SCAN_NETWORK = 3,
      KEY_EXPLORING_PROFILE = 4,
      KEY_EXPLORE_PROFILE = 5,
      KEY_REMOVE_CONOTROLLER = 6,
      KEY_REMOVE_ALL_CONOTROLLERS = 7,
      KEY_ADD_WATCH = 8,
      KEY_REMOVE_WATCH = 9,
      KEY_REMOVE_WATCHES = 10,
      KEY_OBJECT_NAME = 11,
      KEY_SELECTION_OBJECT = 12,
      KEY_TOOLNAME = 13,
      KEY_SPLASH_VERSION = 14,
      KEY_CANCEL = 15,
      KEY_INVALID = 16,

      /// <summary>
      /// Keys 17 to 19 label the IP address, router IP address and subnet fields.
      /// </summary>
      KEY_IP_ADDRESS = 17,
      KEY_ROUTER_IP_ADDRESS = 18,
      KEY_SUBNET = 19,

      KEY_CONFIRM_ABORT_DOWNLOAD_QUESTION = 20,
      KEY_ABORT_QUESTION = 21,

      /// <summary>
      /// Keys 22 to 27 group the polling rate, object access, network and timeout settings.
      /// </summary>
      KEY_POLLING_RATE = 22,
      KEY_OBJECTS_ACCESS_SETTINGS = 23,
      KEY_NETWORK_PARAMETERS = 24,
      KEY_IAM_TIMEOUT = 25,
      KEY_DEVICE_POLLING_PARAMETERS = 26,
      KEY_OBJECT_POLLING_PARAMETERS = 27,

      /// <summary>
      /// Keys 28 to 45 are short shared words and labels, including false and true at 38 and 39 and
      /// the profile view mode keys from 43 to 45.
      /// </summary>
      KEY_OK = 28,
      KEY_ERROR = 29,
      KEY_RESET = 30,
      KEY_TIMEOUT = 31,
      KEY_READPROPERTY = 32,
      KEY_WRITEPROPERTY = 33,
      KEY_WRITE_PRIORITY = 34,
      KEY_OCCUPANCY = 35,
      KEY_NETWORK_SATURATED = 36,
      KEY_WARNING = 37,
      KEY_FALSE = 38,
      KEY_TRUE = 39,
      KEY_VERSION = 40,
      KEY_JALBERIO_COPYRIGHT = 41,
      KEY_RIGHTS_RESERVED = 42,
      KEY_PROFILE_VIEW_MODE = 43,
      KEY_LIST = 44,
      KET_TREE = 45,

      KEY_DOWNLOAD_STOP_QUESTION = 46,
      KEY_DOWNLOAD_SELECT_CONTROLLERS = 47,
      KEY_DOWNLOAD_NO_CONTROLLERS_SELECTED = 48,
      KEY_SELECTION_CONTROLLER = 49,

      #region Priority array context menu
      /// <summary>
      /// Each child key equals 49 plus its priority level, so level 1 is 50, level 8 is 57 and
      /// level 16 is 65; the sixteen values are consecutive.
      /// </summary>
      KEY_PRIORITY_CHILD_1 = 50,
      KEY_PRIORITY_CHILD_2 = 51,
      KEY_PRIORITY_CHILD_3 = 52,
      KEY_PRIORITY_CHILD_4 = 53,
      KEY_PRIORITY_CHILD_5 = 54,
      KEY_PRIORITY_CHILD_6 = 55,
      KEY_PRIORITY_CHILD_7 = 56,
      KEY_PRIORITY_CHILD_8 = 57,
      KEY_PRIORITY_CHILD_9 = 58,
      KEY_PRIORITY_CHILD_10 = 59,
      KEY_PRIORITY_CHILD_11 = 60,
      KEY_PRIORITY_CHILD_12 = 61,
      KEY_PRIORITY_CHILD_13 = 62,
      KEY_PRIORITY_CHILD_14 = 63,
      KEY_PRIORITY_CHILD_15 = 64,
      KEY_PRIORITY_CHILD_16 = 65,
      #endregion Priority array context menu

      KEY_REMOVE_ALL = 66,
      KEY_DNET = 67,

      #region Discovery
      /// <summary>
      /// Discovery keys run from 68 to 80. They include the master, slave and both controller-type
      /// choices, and at 79 and 80 two sort keys named like the two SortingMode members.
      /// </summary>
      KEY_SCAN_BACNET_NETWORK = 68,
      KEY_SCAN = 69,
      KEY_IDENTIFY_CONTROLLER = 70,
      KEY_FROM_ADDRESS = 71,
      KEY_TO_ADDRESS = 72,
      KEY_ADDRESS = 73,
      KEY_CONTROLLER_TYPE = 74,
      KEY_MASTER = 75,
      KEY_SLAVE = 76,
      KEY_MASTER_AND_SLAVE = 77,
      KEY_SORT_BY = 78,
      KEY_SORT_BY_NAME = 79,
      KEY_SORT_BY_INSTANCE_NUMBER = 80,

      #endregion Discovery

      #region Download operation text literals
      /// <summary>
      /// Download status texts occupy 81 to 91, covering waiting, initializing, completion, user
      /// stop, flash erase, ID mismatches and file selection.
      /// </summary>
      KEY_WAITING = 81,
      KEY_INITIALIZING = 82,
      KEY_DOWNLOAD_COMPLETED = 83,
      KEY_STOPPED_BY_USER = 84,
      KEY_WAIT_ERASING_FLASH = 85,
      KEY_DOWNLOAD_STARTING = 86,
      KEY_ARRANGING_FILE_SYSTEM = 87,
      KEY_DOWNLOAD_ERROR = 88,
      KEY_DOWNLOAD_FAMILYID_MISMATCH = 89,
      KEY_DOWNLOAD_CUSTOMERID_MISMATCH = 90,
      KEY_DOWNLOAD_APP_FILE_SELECT = 91,
      #endregion Download operation text literals

      /// <summary>
      /// Keys 92 to 100 cover object ID and instance labels, custom point reading and reports, and
      /// profile exploration results.
      /// </summary>
      KEY_OBJ_ID = 92,
      KEY_OBJ_INSTANCE = 93,
      KEY_READ_FX_CUSTOM_DATA = 94,
      KEY_FX_CUSTOM_POINT_REPORT = 95,
      KEY_ERROR_READING_FX_CUSTOM_POINT = 96,
      KEY_FX_CUSTOM_POINT = 97,
      KEY_BACNET_EXPLORE_PROFILE_REPORT = 98,
      KEY_CONTROLLER_NAME = 99,
      KEY_EXPLORE_PROFILE_FAILED = 100,

      #region Session commands
      /// <summary>
      /// Session keys take 101 to 124: the commands and their results, logger texts, device
      /// mismatch messages, dialog titles, the file filter and three report column titles.
      /// </summary>
      KEY_LOAD_SESSION = 101,
      KEY_LOAD_SESSION_ABORTED = 102,
      KEY_LOAD_SESSION_ERROR = 103,
      KEY_SAVE_SESSION = 104,
      KEY_SESSION_LOADED = 105,
      KEY_SESSION_SAVED = 106,
		KEY_SESSION_LOADED_LOGGER = 107,
		KEY_SESSION_SAVED_LOGGER = 108,
      KEY_SESSION_OPERATION_DONE = 109,
      KEY_SESSION_OPERATION_FAILED = 110,
      KEY_SESSION_CONNECTION_OPENING = 111,
      KEY_SESSION_UI_LAYOUT_LOADING = 112,
      KEY_SESSION_DEVICE_NOT_FOUND=113,
      KEY_SESSION_DEVICE_INCONSISTENT=114,
      KEY_SESSION_DEVICE_ID_MISMATCH=115,
      KEY_SESSION_FAMILY_ID_MISMATCH=116,
      KEY_SESSION_APPLICATION_ID_MISMATCH=117,
      KEY_SESSION_FORM_TITLE = 118,
      KEY_LOAD_SESSION_DIALOG_TITLE = 119,
      KEY_SAVE_SESSION_DIALOG_TITLE = 120,
      KEY_SESSION_DIALOG_FILTER = 121,
      KEY_SESSION_REPORT_OPERATION_COLUMN_TITLE = 122,
      KEY_SESSION_REPORT_STATUS_COLUMN_TITLE = 123,
      KEY_SESSION_REPORT_DESCRIPTION_COLUMN_TITLE = 124,
      #endregion Session commands

      #region Menubar
      /// <summary>
      /// Menu bar keys take 125 to 135. Several share their names with members of eMenuBar,
      /// eMenuBarAbout and eMenuBarConnection, but the numbers differ because those enums count
      /// from 0.
      /// </summary>
      KEY_FILE = 125,
      KEY_CONNECTION = 126,
      KEY_ROUTER_SETTINGS = 127,
      KEY_NETWORK = 128,
      KEY_TOOLS = 129,
      KEY_ABOUT = 130,

      KEY_ABOUT_INFO = 131,


      KEY_MENUBAR_VIEW_WINDOWS = 132,


      KEY_EXIT = 133,

      KEY_OPEN_CONNECTION = 134,
      KEY_CLOSE_CONNECTION = 135,
      #endregion Menubar

      #region Download parameters
      KEY_APDUTIMEOUT = 136,
      KEY_CONFIRM_REQUEST_TIMEOUT = 137,
      KEY_BACNET_WRITE_PROPERTY_SERVICE = 138,
      #endregion Download parameters

      KEY_FIRMWARE = 139,
      KEY_EXIT_CAPTION = 140,
      KEY_REQUEST_EXIT = 141,

      #region Upload & download & Upload forms
      /// <summary>
      /// Keys 142 to 154 serve the upload and download forms, covering titles, buttons, device and
      /// file fields, progress, notes and the abort question.
      /// </summary>
      KEY_FILE_TITLE_DOWNLOAD = 142,
      KEY_FILE_TITLE_UPLOAD = 143,
      KEY_ABORT = 144 ,
      KEY_FINALIZE = 145,
      KEY_START = 146,
      KEY_STOP = 147,
      KEY_DEVICE_ADDRESS = 148,
      KEY_DEVICE_FILENAME = 149,
      KEY_DEVICE_NAME = 150,
      KEY_FILE_TYPE =151,
      KEY_PROGRESS = 152,
      KEY_NOTES =153,
      KEY_UPLOAD_ABORT_QUESTION = 154,
      #endregion Upload form

      KEY_CONNECTION_IP =155,
      KEY_BACNET_PROTOCOL_SETTINGS = 156,

      KEY_CONNECT = 157,
      KEY_UNKNOWN_ERROR = 158,

      KEY_DOWNLOAD = 159,
      KEY_UPLOAD = 160,
      KEY_PEER_TO_PEER = 161,

      KEY_INTERNAL_FW_UPDATING = 162,


      KEY_READING_P2P_INFO = 163,

      KEY_SLAVE_RESPONSE_TIMEOUT = 164,

      /// <summary>
      /// Keys 165 to 177 cover discovery scope and timing texts and the router network, port and
      /// detection settings.
      /// </summary>
      KEY_DISCOVERY_ALL_NETWORK = 165,
      KEY_DISCOVERY_MASTER = 166,
      KEY_DISCOVERY_ALL_NETWORK_WARINGING = 167,
      KEY_DISCOVERY_TIME_PART_A = 168,
      KEY_DISCOVERY_TIME_PART_B = 169,
      KEY_ROUTERS = 170,

      KEY_ROUTER_NETWORK_NUMBER = 171,
      KEY_UDP_PORT = 172,
      KEY_ROUTER_UDP_PORT = 173,
      KEY_ROUTER_DETECT = 174,
      KEY_ROUTER_NOT_DETECT = 175,
      KEY_ROUTER_CHECK = 176,
      KEY_ROUTER_IP_SETTINGS = 177,

      KEY_ABORTED = 178,
      KEY_NOT_UPDATE = 179,

      KEY_WINDOWS = 180,
      KEY_VIEW = 181,

      KEY_EXPLORE_CONTROLLERS_PROFILE_HEADER = 182,
      KEY_EXPLORE_STOP_QUESTION = 183,

      KEY_BACNET_NETWORK_PROFILE_NO_DETECTED_QUESTION = 184,

      KEY_WARNING_CLOSE_P2P_PLUGIN = 185,
      /// <summary>
      /// Keys 186 to 193 name the application compatibility outcomes, from check disabled through
      /// the mismatch and error cases.
      /// </summary>
      KEY_APP_COMPATIBILITY_CHECK_DISABLED = 186,
      KEY_APP_COMPATIBILITY_UNKNOWN = 187,
      KEY_APP_COMPATIBILITY_COMPATIBLE = 188,
      KEY_APP_COMPATIBILITY_INCOMPATIBLEFIRMWARE = 189,
      KEY_APP_COMPATIBILITY_DEVICEMISSMATCH = 190,
      KEY_APP_COMPATIBILITY_CUSTOMERMISSMATCH = 191,
      KEY_APP_COMPATIBILITY_APPLICATIONERROR = 192,
      KEY_APP_COMPATIBILITY_DEVICEERROR = 193,
      KEY_BOX_FLOW_TEST = 194,
      KEY_CLOSE = 195,


      KEY_DOWNLOAD_FAILED = 196,

      KEY_DOWNLOAD_APP_OPERATION_STATUS = 197,
      KEY_DOWNLOAD_COMPATIBLE_FILES_ONLY = 198,
      KEY_APPLICATION_VALUE = 199,
      KEY_DEVICE_VALUE = 200,

      #region Template
      /// <summary>
      /// Template keys take 201 to 217, the highest value in use, covering dialog titles and
      /// filter, logger texts, menu items, watch export, and load, save and export errors with
      /// their titles.
      /// </summary>
      KEY_LOAD_DEVICE_TEMPLATE_DIALOG_TITLE = 201,
      KEY_SAVE_DEVICE_TEMPLATE_DIALOG_TITLE = 202,
      KEY_DEVICE_TEMPLATE_FILTER = 203,
      KEY_TEMPLATE_LOADED_LOGGER = 204,
		KEY_TEMPLATE_SAVED_LOGGER = 205,
      KEY_DEVICE_TEMPLATE_LOAD = 206,
      KEY_DEVICE_TEMPLATE_SAVE = 207,
      KEY_TEMPLATE_INFORMATION = 208,
      KEY_MUST_SAVE_TEMPLATE = 209,
      KEY_DEVICE_WATCH_EXPORT_TITLE = 210,
      KEY_EXPORT_WATCH_DEVICE_FILTER = 211,
      KEY_EXPORT_ERROR = 212,
      KEY_EXPORT_ERROR_TITLE = 213,
      KEY_TEMPLATE_LOAD_ERROR = 214,
      KEY_TEMPLATE_LOAD_ERROR_TITLE = 215,
      KEY_TEMPLATE_SAVE_ERROR = 216,
      KEY_TEMPLATE_SAVE_ERROR_TITLE = 217,
      #endregion
   }
}
