/*
 * Compiles a display application into a database area through DisplaysCompiler. In the
 * intermediate format it builds an extended header area holding two sub-areas, info and lines, and
 * picks their IDs by whether the display is in operator mode. In any other format it builds one
 * display area with a single table whose length is made even. The application GUID given to the
 * compiler becomes "00000000" when this translator serves the master of a distributed application.
 */
using JALBERIO.Common.Devices;
using JALBERIO.Common.Displays;
using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Application.Compiler;

using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.Types;
using JALBERIO.FX.Compilers.Displays;

namespace JALBERIO.FX.Compilers.Translators
{
    public class DisplayTranslator : AreaTranslator
    {
        ICompilingDictionary m_References;
        bool m_isMasterInDistributedApp;

        public DisplayTranslator(FwDatabase db, ICompilingDictionary refereces, bool isMasterInDistributedApp) : base(db)
        {
            m_References = refereces;
            m_isMasterInDistributedApp = isMasterInDistributedApp;
        }

        public override DBArea Translate(object source)
        {
            IDisplayApplication app = source as IDisplayApplication;
            Check.Assert(app != null, "Source must be IDisplayApplication");
            
			// The GUID is read first and then replaced for the distributed master, so the compiler
			// only ever receives the final value.
			string appGuid = m_Database.GetGUUID();
			if (m_isMasterInDistributedApp)
			{
				appGuid = "00000000";
			}

            DisplaysCompiler compiler = new DisplaysCompiler(app, m_References, appGuid);
            DBArea area = null;
            if (m_Database.DBFormat == eCDBApplicationFormat.Intermediate)
            {

                // Operator mode selects the UPA extended ID and the OP areas. Every other mode
                // selects the desktop ID and the display areas.
                eExtendedAreaId extAreaId = (app.ApplicationType == eFXDisplayMode.OPERATOR) ? 
                    eExtendedAreaId.EXT_AREA_UPA : eExtendedAreaId.EXT_AREA_DESKTOP;

                eDBArea eDBArea1 = (app.ApplicationType == eFXDisplayMode.OPERATOR) ? eDBArea.AREA_OP_INFO : eDBArea.AREA_DISPLAY_INFO;
                eDBArea eDBArea2 = (app.ApplicationType == eFXDisplayMode.OPERATOR) ? eDBArea.AREA_OP_LINES : eDBArea.AREA_DISPLAY_LINES;

                // The split compile returns the info text at index 0 and the lines text at index
                // 1, in the order the sub-areas are added below.
                string[] str_areas = compiler.CompileSplittedAreas(true);

                // extended header area...
                area = new DBExtendedArea(0, eDBArea.AREA_DISPLAY_HEADER);

                DBArea subArea = new DBExtendedArea((int)extAreaId, eDBArea1);
                DBWrappingStreamTable infoTable = (DBWrappingStreamTable)DatabaseFactory.CreateTable(eDBTable.TABLE_SEGMENT_PROCESS, str_areas[0]);
                // The compiler is attached as external logger only to the info table. The lines
                // table gets no logger.
                infoTable.SetExternalLogger(compiler);
                subArea.AddTable(infoTable);
                ((DBExtendedArea)area).AddArea(subArea);

                subArea = new DBExtendedArea((int)extAreaId, eDBArea2);
                DBWrappingStreamTable linesTable = (DBWrappingStreamTable)DatabaseFactory.CreateTable(eDBTable.TABLE_SEGMENT_PROCESS, str_areas[1]);
                subArea.AddTable(linesTable);
                ((DBExtendedArea)area).AddArea(subArea);

            }
            else
            {
                string str = compiler.Compile(true);
                area = new DBArea(eDBArea.AREA_DISPLAY);
                DBWrappingStreamTable display = (DBWrappingStreamTable)DatabaseFactory.CreateTable(eDBTable.TABLE_SEGMENT_PROCESS, str);
                // ParifyLength is applied only in this single-area format and is not used on the
                // split tables above.
                display.ParifyLength();
                display.SetExternalLogger(compiler);
                area.AddTable(display);
            }
            return area;
        }
    }
}
