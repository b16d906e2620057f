namespace JALBERIO.Common
{
    public interface IStringConvertable
    {
		/// <summary>
		/// Metodo che partendo da un Oggetto lo trasforma in una stringa 
		/// </summary>
		/// <returns>L'oggetto Serializzato</returns>
		string Serialize();
	}
}
