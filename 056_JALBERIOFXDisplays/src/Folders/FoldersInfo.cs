/*
 * Describes the folder capabilities of a display and the folder types it supports, with string
 * constants for the element and attribute names of folder data. FoldersInfo holds three numeric
 * limits and a set of FolderType objects. Lookups and removals in that set match on FolderType.Id.
 * Each FolderType is fixed at construction. Three of its flags are not stored but derived from its
 * id: only Menu folders may add or remove pages and be removed, and every type except Home may be
 * sent to the menu.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.Utilities.Xml;
using System.Diagnostics.CodeAnalysis;

namespace JALBERIO.FX.Displays.Folders
{
    [Serializable]
    public class FoldersInfo : IFoldersInfo
    {
        public const string FOLDERSINFO_NODE = "FoldersInfo";        
        public const string A_FOLDERSINFO_MAX_FOLDERS = "MaxFolders";
        public const string A_FOLDERSINFO_MAX_MENU_ITEMS = "MaxMenuItems";
        public const string A_FOLDERSINFO_MAX_MENU_LENGTH = "MaxMenuNameLength";

        public const string APD_FOLDER_PAGE_INDEX = "NextPageIndex";
        public const string APD_FOLDER_ORDER = "OrderInMenu";
        #region FOLDER TYPE
        public const string FOLDERTYPE_NODE = "FolderTypes/FolderType";
        public const string A_FOLDERTYPE_ID = "ID";
        public const string A_FOLDERTYPE_TYPE = "Type";
        public const string A_FOLDERTYPE_ALLOW_INACTIVE_BUTTONS = "AllowsInactiveButtons";
        public const string A_FOLDERTYPE_ALLOW_EC = "AllowsEnableConditions";
        public const string A_FOLDERTYPE_ALLOW_PWD_PROTECTION = "AllowsPwdProtection";
        public const string A_FOLDERTYPE_IS_VIRTUAL = "IsVirtual";        
        public const string A_FOLDERTYPE_IS_LED_LINKABLE = "IsLedLinkable";
        public const string A_FOLDERTYPE_IS_BUTTON_LINKABLE = "IsButtonLinkable";
        public const string A_FOLDERTYPE_MAX_PAGES = "MaxPages";
        public const string A_FOLDERTYPE_DEFAULT_ICONID = "DefaultIconID";
        #endregion
        #region FOLDER        
        public const string APD_FOLDERS = "Folders";
        public const string APD_FOLDER = "Folder";
        public const string APD_FOLDER_ID = "Id";
        public const string APD_FOLDER_NAME = "Name";
        public const string APD_FOLDER_TYPE = "TypeId";
        public const string APD_FOLDER_MENU_NAME = "MenuNameId";
        public const string APD_FOLDER_MENU_VISIBLE = "IsVisibleInMenu";
        public const string APD_FOLDER_PASSWORD_LEVEL = "PwdLevelId";
        public const string APD_FOLDER_INACTIVEBUTTONS = "InactiveButtons";
        #endregion


        /// <summary>
        /// Upper limits passed in by the internal constructor; this class never changes them.
        /// </summary>
        private int _maxFolders;
        private int _maxMenuItems;
        private int _maxMenuNameLength;
        /// <summary>
        /// Supported types. This is the same set object the constructor received, so removals made
        /// through DisableFolderSupporting also act on the caller's set.
        /// </summary>
        private ObservableSet<FolderType> _supportedFolderTypes;

        /// <summary>
        /// All values are stored exactly as passed. No range or null check is done, so a null
        /// supportedTypes only fails later, in GetFolderType or DisableFolderSupporting.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal FoldersInfo(int maxFolder, int maxMenuItems, int maxMenuNameLength, ObservableSet<FolderType> supportedTypes)
        {
            _maxFolders = maxFolder;
            _maxMenuItems = maxMenuItems;
            _maxMenuNameLength = maxMenuNameLength;
            _supportedFolderTypes = supportedTypes;
        }
        
        #region IFoldersInfo Membri di

        public int MaxFolders
        {
            get 
            {
                return _maxFolders;
            }
        }

        public ObservableSet<FolderType> SupportedFolderTypes
        {
            get
            {
                return _supportedFolderTypes;
            }
        }

        public int MaxMenuItems
        {
            get
            {
                return _maxMenuItems;
            }
        }

        public int MaxMenuNameLength
        {
            get
            {
                return _maxMenuNameLength;
            }
        }

        /// <summary>
        /// Returns the first supported type whose Id equals the requested enum value, found by a
        /// linear Find over the set. After DisableFolderSupporting has removed a type, that type
        /// can no longer be found here.
        /// </summary>
        public IFolderType GetFolderType(FolderTypeEnum type)
        {
            return _supportedFolderTypes.Find(delegate(FolderType iFt)
               {
                   return iFt.Id == type;
               }
               );
        }

        /// <summary>
        /// Removes the matching type from the supported set, which also removes it from what
        /// GetFolderType can return. The null check means a type that is absent, or already
        /// removed, leaves the set unchanged.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal void DisableFolderSupporting(FolderTypeEnum type)
        {
            FolderType iFt = _supportedFolderTypes.Find(delegate(FolderType iFolderType)
            {
                return iFolderType.Id == type;
            }
            );

            if (iFt != null)
            {
                _supportedFolderTypes.Remove(iFt);
            }
        }

        #endregion
    }

    [Serializable]
    public class FolderType : IFolderType
    {
        /// <summary>
        /// The type id is kept as a raw int and cast to FolderTypeEnum only in Id. The derived
        /// flags below compare against it as an int.
        /// </summary>
        private int _id;
        private string _defaultName;
        private int _maxPagesInFolder;
        private bool _allowsInactiveButtons;
        private bool _allowsPwdProtection;
        private bool _allowsEnablingCondition;
        private int _defaultIconId;
        private bool _isVirtual;
        private bool _isLedLinkable;
        private bool _isButtonLinkable;

        /// <summary>
        /// Callers must pass isLedLinkable before isButtonLinkable, as the signature orders them.
        /// The body assigns the two fields in the opposite order, which has no effect on the
        /// result.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal FolderType(int id, string name, int maxPages, bool inactiveButtons, bool pwdProtection, bool enablingCondition, int defaultIconId, 
            bool isVirtual, bool isLedLinkable, bool isButtonLinkable)
        {
            _id = id;
            _defaultName = name;
            _maxPagesInFolder = maxPages;
            _allowsInactiveButtons = inactiveButtons;
            _allowsPwdProtection = pwdProtection;
            _allowsEnablingCondition = enablingCondition;
            _defaultIconId = defaultIconId;
            _isVirtual = isVirtual;
            _isButtonLinkable = isButtonLinkable;
            _isLedLinkable = isLedLinkable;
        }
        #region IFolderType Membri di

        public FolderTypeEnum Id
        {
            get
            {
                // A cast from int to an enum never fails in C#. An id with no matching
                // FolderTypeEnum member still comes back as that number.
                return (FolderTypeEnum)_id;
            }
        }

        public string DefaultName
        {
            get 
            {
                return _defaultName;
            }
        }

        public int MaxPagesInFolder
        {
            get
            {
                return _maxPagesInFolder;
            }
        }

        public bool AllowsInactiveButtons
        {
            get
            {
                return _allowsInactiveButtons;
            }
        }

        public bool AllowsEnablingCondition
        {
            get
            {
                return _allowsEnablingCondition;
            }
        }

        public bool AllowsPwdProtection
        {
            get
            {
                return _allowsPwdProtection;
            }
        }

        /// <summary>
        /// Derived from the id rather than stored: only the Menu type allows pages to be added or
        /// removed.
        /// </summary>
        public bool AllowsPageAddOrRemove
        {
            get
            {
                if (_id == (int)FolderTypeEnum.Menu)
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// True for every type except Home, including ids that match no enum member.
        /// </summary>
        public bool AllowsSendToMenu
        {
            get
            {
                if (_id != (int)FolderTypeEnum.Home)
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Uses the same test as AllowsPageAddOrRemove: only Menu folders can be removed.
        /// </summary>
        public bool CanBeRemoved
        {
            get
            {
                if (_id == (int)FolderTypeEnum.Menu)
                {
                    return true;
                }
                return false;
            }
        }

        public int DefaultIconId
        {
            get
            {
                return _defaultIconId;
            }
        }

        public bool IsVirtual
        {
            get
            {
                return _isVirtual;
            }
        }

        public bool IsLedLinkable
        {
            get
            {
                return _isLedLinkable;
            }
        }
        public bool IsButtonLinkable
        {
            get
            {
                return _isButtonLinkable;
            }
        }
        #endregion

        /// <summary>
        /// Prints the numeric id, not the enum name, followed by a comma and the default name. For
        /// example, id 2 with name "Setup" gives "2,Setup".
        /// </summary>
        public override string ToString()
        {
            return _id + "," + _defaultName; 
        }
    }
}
