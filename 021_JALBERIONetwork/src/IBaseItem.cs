/*
 * Describes a named item whose value can be read, written and typed.
 */
namespace JALBERIO.Network
{
	public interface IBaseItem
	{
		IJCIValue Value
		{
			get;
			set;
		}

		IJCIType VarType
		{
			get;
		}

		bool IsStructured
		{
			get;
		}

		string Name
		{
			get;
			set;
		}
	}
}
