/*
 * Base for object compilers: subclasses produce an object's bytes through Compile, and
 * GetHexStream turns those bytes into a hex string.
 */
using System.Linq;
using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Compilers.Objetcs
{   
    public abstract class ObjectCompiler:IAppObjectCompiler
    {
        protected const int DIM_CDB_OBJ_HEADER = 4;

        public abstract DBTable.ByteArray Compile(IAppObject obj);

        public ObjectCompiler() { }

        public string GetHexStream(IAppObject obj)
        {
            // Calls the subclass's Compile, so the hex reflects whatever bytes that subclass
            // produces.
            DBTable.ByteArray bytes = this.Compile(obj);
            return JALBERIO.Utilities.Converters.BaseConverter.ByteToHex(bytes.ToArray ());


        }
    }
}
