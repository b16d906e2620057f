namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
   /// <summary>
   /// Image size type.
   /// </summary>
   public enum NetworkListViewImageSize
   {
      /// <summary>
      /// Each value is a pixel size, so a cast gives the size directly. For example, (int)eMedium
      /// is 48.
      /// </summary>
      eSmall = 32,
      eMedium = 48,
      eLarge = 64
   }
}
