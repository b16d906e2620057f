using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;

using JALBERIO.Common;
using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.UoM;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.FX.Displays.Buttons;
using JALBERIO.FX.Displays.Events;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.FX.Displays.Leds;
using JALBERIO.FX.Displays.Schedulers;
using JALBERIO.FX.Displays.Trends;
using JALBERIO.FX.Profiles.Displays;

namespace JALBERIO.FX.Displays
{
    /// <summary>
    /// Base of the parsers that build a display application: the display comes from the display
    /// base folder (DBConnections.DisplayPath), the default buttons and LEDs from the display, the
    /// rest from the parser's own source.
    /// </summary>
    internal abstract class DisplayApplicationParser
    {
        #region Fields

        public const string APD_DISPLAY_NODE = "Display";
        public const string APD_DISPLAY_NAME = "Name";
        public const string APD_DISPLAY_FW_VERSION = "FWVersion";
        public const string APD_DISPLAY_TYPE = "DisplayType";
        public const string APD_DISPLAY_MASTER_LANGUAGE = "MasterLanguage";
        public const string APD_DISPLAY_SECTION_FORMAT = "SectionFormat";

        protected internal DisplayControlApplication _cntrApp;
        protected internal XmlElement _displayEl;
        protected internal string _displayBasePath;
        internal DisplayBuilder _dispBuilder;

        #endregion

        protected DisplayApplicationParser(DisplayControlApplication cntrApp)
        {
            _cntrApp = cntrApp;
            _displayBasePath = DBConnections.GetInstance().DisplayPath;
            _dispBuilder = new DisplayBuilder(_displayBasePath);
        }

        internal abstract DisplayApplication Parse(XmlNode displayNode, eDisplayParts parts);

        protected internal abstract void InnerParseButtons(DisplayApplication dispAppl);

        protected internal abstract void InnerParseLeds(DisplayApplication dispAppl);

        #region Buttons and Leds

        /// <summary>
        /// The display's default buttons first, then the ones the parser's source holds.
        /// </summary>
        internal void ParseButtons(DisplayApplication dispAppl)
        {
            foreach (IApplicationButton button in BuildButtons(dispAppl.Display))
            {
                dispAppl.ApplicationButtons.Add(button);
            }
            InnerParseButtons(dispAppl);
        }

        /// <summary>
        /// One application LED, without conditions, for each LED of the display; then the
        /// conditions the parser's source holds.
        /// </summary>
        internal void ParseLeds(DisplayApplication dispAppl)
        {
            if (dispAppl.Display.HasLeds)
            {
                ApplicationLedBuilder builder = (ApplicationLedBuilder)dispAppl.BuildersPool.GetBuilder<IApplicationLedBuilder>();
                foreach (ILed led in dispAppl.Display.LedsInfo.SupportedLeds)
                {
                    if (dispAppl.ApplicationLeds.Find(delegate(IApplicationLed l) { return l.Led.Id == led.Id; }) == null)
                    {
                        dispAppl.ApplicationLeds.Add(builder.CreateLed(led));
                    }
                }
            }
            InnerParseLeds(dispAppl);
        }

        /// <summary>
        /// The buttons the display firmware defines: one per default association (a key or a
        /// combination of keys), with its default task.
        /// </summary>
        protected internal ObservableSet<IApplicationButton> BuildButtons(IDisplay display)
        {
            ObservableSet<IApplicationButton> buttons = new ObservableSet<IApplicationButton>();
            ButtonsInfo info = display.ButtonsInfo as ButtonsInfo;
            if (info == null || info.DefaultAssociation == null)
            {
                return buttons;
            }
            ApplicationButtonBuilder builder = new ApplicationButtonBuilder(display);
            foreach (DictionaryEntry association in info.DefaultAssociation)
            {
                IApplicationButton button = builder.CreateApplicationButton(info.GetButtons((string)association.Key));
                ITask task = info.GetTask((int)association.Value);
                if (task != null)
                {
                    button.TaskOnPress.Add(builder.CreateApplicationTask(task));
                }
                buttons.Add(button);
            }
            return buttons;
        }

        /// <summary>
        /// Buttons in the order of their keys; the set's events stay silent while it is refilled.
        /// </summary>
        internal void SortApplicationButtons(DisplayApplication dispAppl)
        {
            List<IApplicationButton> sorted = new List<IApplicationButton>(dispAppl.ApplicationButtons);
            sorted.Sort(new ButtonsComparer());
            dispAppl.ApplicationButtons.FreezeEvents();
            dispAppl.ApplicationButtons.Clear();
            dispAppl.ApplicationButtons.AddRange(sorted);
            dispAppl.ApplicationButtons.UnFreezeEvents();
        }

        /// <summary>
        /// Folders in menu order; the set's events stay silent while it is refilled.
        /// </summary>
        internal void SortFolders(ObservableSet<IFolder> folders)
        {
            List<IFolder> sorted = new List<IFolder>(folders);
            sorted.Sort(delegate(IFolder a, IFolder b) { return a.OrderInMenu.CompareTo(b.OrderInMenu); });
            folders.FreezeEvents();
            folders.Clear();
            folders.AddRange(sorted);
            folders.UnFreezeEvents();
        }

        #endregion

        #region Control application

        /// <summary>
        /// Brings the events, trends and schedulers of the application in line with the control
        /// application, for the parts asked.
        /// </summary>
        internal void Update(DisplayApplication dispAppl, IDisplayControlApplication cntrApp, eDisplayParts parts)
        {
            if ((parts & eDisplayParts.Events) == eDisplayParts.Events)
            {
                new EventsBuilder(dispAppl, cntrApp).BuildEvents();
            }
            if ((parts & eDisplayParts.Trends) == eDisplayParts.Trends)
            {
                new TrendsBuilder(dispAppl).BuildTrends();
            }
            if ((parts & eDisplayParts.Schedulers) == eDisplayParts.Schedulers)
            {
                new SchedulerBuilder(dispAppl).BuildSchedulers();
            }
        }

        #endregion

        #region Units of measure

        /// <summary>
        /// An application without measure systems takes the display's, the first as primary.
        /// </summary>
        internal void AddUoMSystems(DisplayApplication dispAppl)
        {
            if (dispAppl.SelectedUoMSystems.Count > 0)
            {
                return;
            }
            foreach (eMeasureSystem system in dispAppl.Display.PointsInfo.SupportedUoMSystems)
            {
                dispAppl.SelectedUoMSystems.Add(system);
            }
            if (dispAppl.SelectedUoMSystems.Count > 0)
            {
                dispAppl.Primary = dispAppl.SelectedUoMSystems[0];
            }
        }

        /// <summary>
        /// The measure-system preference point, if the application has one, shows the primary
        /// system.
        /// </summary>
        internal void UpdateUoMPreference(DisplayApplication dispAppl)
        {
            dispAppl.SynchronizeOnUomMeasureChanging(dispAppl.Primary);
        }

        #endregion

        #region Texts

        /// <summary>
        /// Each language gets the display's system texts it does not hold yet, taken from the
        /// display language of the same id (or the default master).
        /// </summary>
        internal void AddDefaultSystemTexts(DisplayApplication dispAppl)
        {
            LanguagesInfo info = dispAppl.Display.LanguagesInfo as LanguagesInfo;
            foreach (ApplicationLanguage lang in dispAppl.Languages)
            {
                Language source = info.GetMasterOrDefaultLanguage(lang.LanguageID);
                foreach (DefaultApplicationText refText in source.AvailableSystemTexts)
                {
                    if (lang.GetSystemText(refText.Capability.Id, refText.Id) == null)
                    {
                        lang.AddSystemText(new ApplicationSystemText(refText, true));
                    }
                }
            }
        }

        /// <summary>
        /// Each language gets, as user texts, the display's application texts it does not hold
        /// yet.
        /// </summary>
        internal void AddApplicationTexts(DisplayApplication dispAppl)
        {
            LanguagesInfo info = dispAppl.Display.LanguagesInfo as LanguagesInfo;
            foreach (ApplicationLanguage lang in dispAppl.Languages)
            {
                Language source = info.GetMasterOrDefaultLanguage(lang.LanguageID);
                foreach (DefaultApplicationText refText in source.AvailableApplicationTexts)
                {
                    if (lang.GetApplicationTextInUserText(refText.Capability.Id, refText.Id) == null)
                    {
                        lang.AddUserText(dispAppl.GetFreeUserTextID(), new ApplicationSystemText(refText, false));
                    }
                }
            }
        }

        /// <summary>
        /// Sets the text of one system text (capability, id) of a language; an empty text keeps the
        /// display's default.
        /// </summary>
        internal void UpdateSystemText(ApplicationLanguage lang, int capabilityId, int textId, string text)
        {
            IApplicationSystemText sysText = lang.GetSystemText(capabilityId, textId);
            if (sysText != null && !String.IsNullOrEmpty(text))
            {
                sysText.Text = text;
            }
        }

        #endregion
    }
}
