/*
 * Carries the character information and maximum length for a display text box; only the length can
 * change after construction.
 */
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class DisplayTextboxDto
    {
        ICharactersInfo mCharInfo;
        int mMaxLength;

        public DisplayTextboxDto(ICharactersInfo charInfo,int maxLength)
        {
            mCharInfo= charInfo;
            mMaxLength = maxLength;
        }

        public ICharactersInfo CharactersInfo
        {
            get { return mCharInfo; }
        }

        /// <summary>
        /// Read-write, unlike CharactersInfo, which is fixed by the constructor.
        /// </summary>
        public int MaxLength
        {
            get { return mMaxLength; }
            set { mMaxLength = value; }
        }
    
    }
}
