/*
 * Pairs an image with a flag telling whether it is left aligned; both are set in the constructor
 * and can only be read afterwards.
 */
using System.Drawing;


namespace JALBERIO.Skin.Core
{
    public class HeaderImage
    {
        #region member

        private Image mImage;

        private bool mIsLeftAligned;

        #endregion

        public HeaderImage(Image image, bool isLeftAligned)
        {
            mImage = image;
            mIsLeftAligned = isLeftAligned;
        }

        #region interface

        public Image Image
        {
            get {  return mImage;  }
        }

        public bool IsLeftAligned
        {
            get { return mIsLeftAligned; }
        }

        #endregion interface
    }
}
