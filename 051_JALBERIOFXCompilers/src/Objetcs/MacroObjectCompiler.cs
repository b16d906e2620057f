/*
 * Compiles a macro object by translating its nested application objects into a new
 * MacroBlocksTable and returning that table's bytes.
 */
using JALBERIO.Common.Objects;
using JALBERIO.FX.Compilers.Translators;
using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Compilers.Objetcs
{
    public class MacroObjectCompiler : ObjectCompiler
	{
		/// <summary>
		/// The translator is supplied by the caller and reused by every Compile call.
		/// </summary>
		ObjectsTranslator m_objectsTranslator;
		
      
        public MacroObjectCompiler(ObjectsTranslator objectsTranslator)
        {
			m_objectsTranslator = objectsTranslator;

        }

        public override DBTable.ByteArray Compile(IAppObject obj)
        {
            IMacroObject macroObj = (IMacroObject)obj;

            // A new table per call keeps one macro's blocks separate from another's.
            DBTable macroBlockTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.MacroBlocksTable);
            this.m_objectsTranslator.TranslateObjects(macroBlockTable, macroObj.AppObjects);
            return macroBlockTable.GetByteArray();
        }
    }
}
