using System;

namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Represents an item that contains texts.
    /// </summary>
    public interface IUserText : IComparable, ICloneable
    {
        /// <summary>
        /// Gets and sets the contained text.
        /// </summary>
        string Text
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the maximum text length that can be stored.
        /// </summary>
        int MaxLength
        {
            get;
        }
        
        /// <summary>
        /// Gets the text occurencies.
        /// </summary>
        int Occurencies
        {
            get;
        }
    }
}
