/*
 * Enumerations of generic value kinds and of hardware channel and setup categories.
 */
using System;

namespace JALBERIO.Common.Types
{
    public enum eGenericType { Numeric, Enumeration, Struct, Textual, Array, Unknown };

	public enum eHwEnumType {	eAIChannel, eAISetup, eAIFanSetup, eDIChannel,
								eAOChannel, eAOSetup, eDOChannel
							};
}
