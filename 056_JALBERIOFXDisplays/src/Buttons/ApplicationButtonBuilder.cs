using System;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.Common;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.Buttons
{
    /// <summary>
    /// Creates application buttons and tasks using the limits published by the display's
    /// ButtonsInfo, so new objects always start within the panel's supported bounds.
    /// </summary>
    [Serializable]
    public class ApplicationButtonBuilder : IApplicationButtonBuilder,
                                            IBuilder
    {
        /// <summary>
        /// The display
        /// </summary>
        private IDisplay _display;

        /// <summary>
        /// Initializes a new instance of the <see cref="ApplicationButtonBuilder"/> class.
        /// </summary>
        /// <param name="display">The display.</param>
        internal ApplicationButtonBuilder(IDisplay display)
        {
            _display = display;
        }

        /// <summary>
        /// Creates the application button.
        /// </summary>
        /// <param name="bList">The b list.</param>
        /// <returns></returns>
         public IApplicationButton CreateApplicationButton(ObservableSet<IButton> bList)
        {
            // The per-button task limits come from the display at creation time; later changes to
            // ButtonsInfo do not alter buttons already created.
            int onPress = _display.ButtonsInfo.MaxTaskOnPress;
            int onRelease = _display.ButtonsInfo.MaxTaskOnRelease;
            // New buttons start with the account level at index 0 as their protection level.
            IApplicationButton appButton = new ApplicationButton(bList, _display.AccountsInfo.GetLevel(0), onPress, onRelease);

            return appButton;
        }

        /// <summary>
        /// Creates the applicationTask.
        /// </summary>
        /// <param name="tsk">The tsk.</param>
        /// <returns></returns>
        public IApplicationTask CreateApplicationTask(ITask tsk)
        {
            IApplicationTask appTsk = new ApplicationTask(tsk);

            // Every new task starts at the lowest validation time the panel allows rather than
            // zero.
            appTsk.ValidationTime = _display.ButtonsInfo.LowerValidationTime;

            return appTsk;
        }

        /// <summary>
        /// Creates an applicationButton with only 1 iButton.
        /// </summary>
        /// <param name="b"></param>
        /// <returns></returns>
        internal IApplicationButton CreateApplicationButton(IButton b)
        {
            // Wraps a single button in a one-item set so that single and multiple buttons share
            // one creation path.
            ObservableSet<IButton> tmpList = new ObservableSet<IButton>();

            tmpList.Add(b);
            return CreateApplicationButton(tmpList);
        }
    }
}
