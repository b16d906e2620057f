namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
   /// <summary>
   /// Profile view mode.
   /// </summary>
   public enum ProfileViewMode
   {
      /// <summary>
      /// List mode.
      /// </summary>
      eList,
      /// <summary>
      /// Tree mode.
      /// </summary>
      eTree
   }
}
