/*
 * Extends a type so its values can be written to and read from streams in a chosen serialized
 * format. Each overload pair adds a Boolean reverse flag.
 */
using System;
using System.IO;

namespace JALBERIO.Common.Types
{
    public interface ITypeEx : IType
    {
        void Serialize(Stream outputStream, IValue val, eSerializedFormat mode);
        void Serialize(Stream outputStream, IValue val, eSerializedFormat mode, Boolean reverse);

        IValue Deserialize(Stream inputStream, eSerializedFormat mode);
        IValue Deserialize(Stream inputStream, eSerializedFormat mode, Boolean reverse);
    }
}
