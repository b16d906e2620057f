using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.Languages
{
    /// <summary>
    /// Permet de gérer les événements sur le evenements de type textes.
    /// </summary>
    internal class TextChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Texte concerné.
        /// </summary>
        private IUserText _text;

        /// <summary>
        /// Id du menu associé à l'événement.
        /// </summary>
        private int _id;

        /// <summary>
        /// Constructeur avec l'id et un texte.
        /// </summary>
        /// <param name="id">Identifiant du texte.</param>
        /// <param name="text">Texte concerné.</param>
        public TextChangedEventArgs(int id, IUserText text)
        {
            // The id is either a key of the language's user texts or a position in its system
            // texts list. It is -1 when no text matched.
            this._text = text;
            this._id = id;
        }

        /// <summary>
        /// Retourne l'identifiant du texte concerné.
        /// </summary>
        /// <returns>L'identifiant du texte concerné.</returns>
        public int TextId
        {
            get { return _id; }
        }

        /// <summary>
        /// Retourne le texte concerné.
        /// </summary>
        /// <returns>Le texte concerné.</returns>
        public IUserText Text
        {
            // This is the text object itself, so listeners read its current value.
            get { return _text; }
        }
    }
}
