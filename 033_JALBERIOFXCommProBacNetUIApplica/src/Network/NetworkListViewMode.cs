namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
   /// <summary>
   /// List view mode.
   /// </summary>
   public enum NetworkListViewMode
   {
      /// <summary>
      /// Values are 0 to 2 in the order shown. Reordering them changes the values.
      /// </summary>
      eLargeImage,
      eTile,
      eList
   }
}
