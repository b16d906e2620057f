using System;

namespace Intellisense
{
    /// <summary>
    /// A word of the expression language (a logic or compare operator) as the editor writes it.
    /// </summary>
    [Serializable()]
    public class ReservedWord
    {
        private string m_Word;

        public ReservedWord(string word)
        {
            m_Word = word;
        }

        public string Word
        {
            get { return m_Word; }
        }
    }
}
