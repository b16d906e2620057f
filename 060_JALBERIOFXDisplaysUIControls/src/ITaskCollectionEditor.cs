using System;
using System.Collections.Generic;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Thisnterface is exposed by controls working on task collections.
    /// </summary>
    public interface ITaskCollectionEditor : IEditor ,System.ComponentModel.ISupportInitialize
    {
        #region Action members
        #region Info members 

        #region Action members
			
        #region Events 
		
        /// <summary>
        /// Raised when user interface TaskValidationMode has changed its state.
        /// </summary>
        event EventHandler StatusChanged;

        /// <summary>
        /// Raised when selected task  has changed.
        /// </summary>
        event EventHandler SelectedTaskChanged;
			
        #endregion

        #endregion

        #region Action members

        /// <summary>
        /// This method is used to set the task collection to edit.
        /// </summary>
        /// <param name="tasks">The <see cref="ITask"/> collection.</param>
        void SetTasks(GenericSet<IApplicationTask> tasks);

        /// <summary>
        /// This method is used to get the task collection editor results.
        /// </summary>
        GenericSet<IApplicationTask> GetTasks();
        #region Init/Action members 
        #region Commands 

        #endregion

        #endregion
        #endregion

        #endregion
        #region Info members
        #region Action members
        #region Init members

        /// <summary>
        /// This method is used to initialize the user interface.
        /// </summary>
        /// <param name="application">The <see cref="IDisplayApplication"/> to edit.</param>
        /// <param name="tasks">The task available to be assigned.</param>
        /// <param name="values">The value to be inserted in TaskValidationValues ComboBox.</param>
        /// <param name="maxTaskCount">The maximum number of task for this task collection.</param>
        /// <param name="applicationButtonBuilder">The <see cref="IApplicationButtonBuilder"/> containing information fr the current button.</param>
        void Initialize(IDisplayApplication application, GenericSet<ITask> tasks, List<int> values, int maxTaskCount, IApplicationButtonBuilder applicationButtonBuilder);
        #region Init/Info members
			
        #endregion
        #region Info/Action members 
			
        #endregion
        #endregion
        #region Action members
        #region Init members
			
      
        /// <summary>
        /// This method is used to check the validity status of the currently choosed options.
        /// </summary>
        /// <returns>True if something is wrong in choosen options. False otherwise.</returns>
        bool GetIsValid();

		
        /// <summary>
        /// Selects a task 
        /// </summary>
        /// <param name="task">The task to select.</param>
        /// <returns>True if the task has been selected. False otherwise.</returns>
        bool SelectTask(IApplicationTask task);
        #endregion
        #endregion
        #region Init/Action members
        #region Command members

        #endregion

        #region Info/Action members 

        #region Info members 

        #endregion


        #region Action members
			

			
			
		
        #endregion
        #endregion
        #region Init/Action members
        #region Property members with reference member support
        /// <summary>
        /// Gets/Sets the value that controls TaskValidationValue NumUpDown Enabled state.
        /// </summary>
        bool IsValidationTimeEditable
        {
            // This controls whether the validation time can be edited in the number box.
            get;
            set;
        }

        /// <summary>
        /// Gets the selected task associated with its validation criteria.
        /// </summary>
        IApplicationTask SelectedTask
        {
            get;
        }
        #endregion
        #region Property members with control member support
		

        #endregion
        #region Property members with reference member support
        /// <summary>
        /// Gets/Sets the value that controls TaskValidationValue ComboBox Enabled state.
        /// </summary>
        bool IsValidationTimeStatic
        {
            // This controls whether the validation time can be chosen in the combo box, separately
            // from IsValidationTimeEditable.
            get;
            set;
        }
        #endregion

        #endregion
        #endregion
        #endregion
        #endregion
        #endregion
    }
}
