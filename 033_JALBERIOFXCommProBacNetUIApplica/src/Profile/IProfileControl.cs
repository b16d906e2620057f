using System;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
   /// <summary>
   /// Profile item control.
   /// </summary>
   public interface IProfileControl
   {
      #region Methods
      /// <summary>
      /// Creates the profile items.
      /// </summary>
      /// <param name="controller">Controller.</param>
      void MakeProfileItems(JALBERIO.FXCommProBacNet.Engine.ObjectModel.IController controller);

      /// <summary>
      /// Removes all profile items.
      /// </summary>
      void RemoveProfileItems();

      /// <summary>
      /// Enable related objects.
      /// </summary>
      /// <param name="controller">Controller.</param>
      void EnableProfileItems(JALBERIO.FXCommProBacNet.Engine.ObjectModel.IController controller);

      /// <summary>
      /// Refreshes the shown name for a controller whose items are already listed.
      /// </summary>
      void UpdateControllerName(JALBERIO.FXCommProBacNet.Engine.ObjectModel.IController controller);

		/// <summary>
		/// Brings the given object into view in the profile items.
		/// </summary>
		void HighlightObject(ICommProObject obj);

      /// <summary>
      /// Reorders the profile items by name or by instance number.
      /// </summary>
      void Sort(SortingMode sortingMode);
      #endregion

      #region Events
      /// <summary>
      /// On selected object event.
      /// </summary>
      event EventHandler<ProfileControlEventArgs> SelectedObjectEvent;
      /// <summary>
      /// On add to watch object event.
      /// </summary>
      event EventHandler<ProfileControlEventArgs> AddToWatchObjectEvent;
      #endregion
   }
}
