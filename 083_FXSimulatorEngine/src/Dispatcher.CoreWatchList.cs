using JALBERIO.Common.Collections;
using JALBERIO.Common.Types;
using JALBERIO.FX;
using Converter = JALBERIO.Common.Items.Converter;

namespace FXSimulatorEngine
{
    public partial class Dispatcher
    {
        /// <summary>
        /// A core has read its watched values: every changed reading is converted, handed to its
        /// simulated output and announced to the GUI, which adds it to its watches.
        /// </summary>
        private void oCoreDev_ChangeWatchList(SyncronizedCollection oeCoreDevWatchList, eWatchMode wmMode)
        {
            foreach (Outputbase ob in oeCoreDevWatchList)
            {
                if (!ob.Changed)
                    continue;
                ob.Changed = false;

                foreach (WatchEntry itm in moWatchList)
                {
                    if (itm.OutputObj != ob)
                        continue;
                    Value val = (Value)Converter.RawToValue((IType)itm.SimOutput.GetTypeInfo(), (byte[])ob.rwbVarValue.Clone(), false);
                    itm.SimOutput.UpdateValue(val);
                    if (ChangeDspWatchList != null)
                        ChangeDspWatchList(itm.SimOutput, eWatchMode.Add);
                    break;
                }
            }
        }
    }
}
