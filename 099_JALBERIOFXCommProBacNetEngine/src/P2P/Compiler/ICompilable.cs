namespace JALBERIO.FXCommProBacNet.Engine.P2P.Compiler
{
	/// <summary>
	/// Interface for the classes that can be defined as an opaque structure
	/// </summary>
	public interface ICompilable
	{
        /// <summary>
        /// Compile as a stream of byes the object
        /// </summary>
        /// <returns>An array of bytes of the defined object</returns>
        byte [] Compile();

        /// <summary>
        /// Takes all the information from an array of bytes to
        /// return the object defined.
        /// </summary>
        /// <param name="bytes">An array of bytes that represents the object.</param>
        /// <returns>
        /// true if the object parsing was successful 
        /// false otherwise
        /// </returns>
        bool Decompile(byte[] bytes);
	}
}
