using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// About submenus.
   /// </summary>
   public enum eMenuBarAbout
   {
      /// <summary>
      /// The only member, with the value 0.
      /// </summary>
      KEY_ABOUT_INFO
   }
}
