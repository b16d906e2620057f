namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represent low level informations about characters supported by each display.
    /// </summary>
    public interface ICharactersInfo
    {
        /// <summary>
        /// Tells whether the display can show this character.
        /// </summary>
        bool Supports(char c);

        string GetFlat(string str);
    }
}
