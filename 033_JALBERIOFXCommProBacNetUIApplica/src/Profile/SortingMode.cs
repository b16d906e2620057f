namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
   /// <summary>
   /// Sorting mode for profile.
   /// </summary>
   public enum SortingMode
   {
      /// <summary>
      /// Sort by name.
      /// </summary>
      eByName,
      /// <summary>
      /// Sort by instance number.
      /// </summary>
      eByInstanceNumber
   }
}
