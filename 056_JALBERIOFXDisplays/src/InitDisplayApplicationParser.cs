/*
 * Builds a fresh DisplayApplication from an initialisation template instead of a full saved
 * application. The template's first child holds pipe-separated fields: display name, firmware
 * version, hardware version and application mode. The display name and firmware version select a
 * Display through the builder. The new application is then filled in a fixed order: system and
 * application texts, the Home folder and unit-of-measure systems, followed by the base class's
 * update, button and LED parsing, button sorting and unit preference.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Xml;

using JALBERIO.FX.Displays;
using JALBERIO.FX.Displays.Languages;

using JALBERIO.FX.Displays.Folders;
using JALBERIO.FX.Profiles.Displays;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Trends;
using JALBERIO.Common.Displays.Folders;

namespace JALBERIO.FX.Displays
{
    [SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")]
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    internal class InitDisplayApplicationParser : DisplayApplicationParser
    {
        #region CONSTRUCTORS
        public InitDisplayApplicationParser(DisplayControlApplication cntrApp)
            : base(cntrApp) 
        {
        }

        #endregion
     
        #region PARSER METHODS
        /// <summary>
        /// Returns the built application. It throws DisplayException when the name or firmware
        /// version is empty, or when the builder yields no display.
        /// </summary>
        internal override DisplayApplication Parse(XmlNode displayTemplate, eDisplayParts parts)
        {
            DisplayApplication dispAppl = null;

            // The text needs at least four '|'-separated fields; fewer makes the index accesses
            // below throw IndexOutOfRangeException. For example, "D1|2.0|1|Mode" gives name "D1",
            // firmware "2.0", hardware "1" and mode "Mode".
            String[] initParams = displayTemplate.FirstChild.InnerText.Split('|');

            //Gets the display name
            String displayName = initParams[0];
            String displayFwVersion = initParams[1];
            String displayHwVersion = initParams[2];
            // Enum.Parse is case-sensitive and throws ArgumentException for text that is not a
            // member name or number. This happens before the name and firmware checks below run.
            eFXDisplayMode type = (eFXDisplayMode)Enum.Parse(typeof(eFXDisplayMode), initParams[3]);

           
            if (String.IsNullOrEmpty(displayName) != true && String.IsNullOrEmpty(displayFwVersion) != true)
            {
                Display display = (Display)_dispBuilder.Build(displayName, displayFwVersion); 

                if (display != null)
                {
                    // The application's master language starts as the display's default master
                    // language. _addSystemTexts relies on this value.
                    dispAppl = new DisplayApplication(display, ((LanguagesInfo)display.LanguagesInfo).DefaultMasterLanguageId);
                    dispAppl.SetControlApplication(_cntrApp);
                    dispAppl.ApplicationType = type;

                    // Texts are added before the folders and before the parse steps that follow.
                    _addSystemTexts(dispAppl);
                    _addApplicationTexts(dispAppl);
                    _addsHomeFolder(dispAppl);
                    AddUoMSystems(dispAppl);
                    // METODI DI PARSING SPECIFICI PER TIPO DI GRUPPO

                     dispAppl.SetControlApplication(_cntrApp);
                     Update(dispAppl, _cntrApp, parts);
                     ParseButtons(dispAppl);                 
                    ParseLeds(dispAppl);

                    SortApplicationButtons(dispAppl);

                    UpdateUoMPreference(dispAppl);
                }
                else
                {
                    throw new DisplayException("The display file is not present:\n" + displayName);
                }
            }
            else
            {
                throw new DisplayException("Display name or FwVersion not specified:\n");
            }

            return dispAppl;
        }

        /// <summary>
        /// Empty override, so this parser adds no buttons of its own at this step.
        /// </summary>
        protected internal override void InnerParseButtons(DisplayApplication dispAppl)
        {
        }

        /// <summary>
        /// Empty override, so this parser adds no LEDs of its own at this step.
        /// </summary>
        protected internal override void InnerParseLeds(DisplayApplication dispAppl)
        {
        }

        #endregion

        #region PRIVATE METHODS

        /// <summary>
        /// Appends one Home system folder, made by a FolderBuilder bound to this application, to
        /// the application's folder list.
        /// </summary>
        private void _addsHomeFolder(DisplayApplication dispApp)
        {
            Display display = (Display)dispApp.Display;

            FolderBuilder fb = new FolderBuilder(dispApp);
            IFolder homeFolder = fb.CreateSystemFolder(FolderTypeEnum.Home);
            dispApp.Folders.Add(homeFolder);
        }

        
        /// <summary>
        /// Copies each system text that the display defines for the master language into the
        /// application's master language only. Each copy is wrapped with the flag true, which marks
        /// it as a system text.
        /// </summary>
        private void _addSystemTexts(DisplayApplication dispAppl)
        {
            Display display = dispAppl.Display as Display;
            Language language = display.LanguagesInfo.GetLanguage(dispAppl.MasterLanguage) as Language;
            foreach (DefaultApplicationText refText in language.AvailableSystemTexts)
            {
                IApplicationSystemText sysText = new ApplicationSystemText(refText, true);
                (dispAppl.Languages.GetMasterLanguage() as ApplicationLanguage).AddSystemText(sysText);
            }
        }

        /// <summary>
        /// For each language in the application, it takes the application texts from the display's
        /// language with that id, falling back to the master or default language. Each text is
        /// wrapped with the flag false and stored as a user text.
        /// </summary>
        private void _addApplicationTexts(DisplayApplication dispAppl)
        {
            Display display = dispAppl.Display as Display;
            foreach (ApplicationLanguage lang in dispAppl.Languages)
            {
                Language sourceLanguage = (display.LanguagesInfo as LanguagesInfo).GetMasterOrDefaultLanguage(lang.LanguageID);
                foreach (DefaultApplicationText refText in sourceLanguage.AvailableApplicationTexts)
                {
                    IApplicationSystemText sysText = new ApplicationSystemText(refText, false);
                    // A new free id is requested for every text in every language, so the ids
                    // depend on how many texts have already been added.
                    int txtId = dispAppl.GetFreeUserTextID();
                    ((ApplicationLanguage)lang).AddUserText(txtId, sysText);
                }
            }
        }
        #endregion
    }
}
