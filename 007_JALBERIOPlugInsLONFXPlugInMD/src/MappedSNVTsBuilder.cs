using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    /// <summary>
    /// One SNVT description table entry: the NV's index on the Neuron, its index in the application, and the
    /// scaling (A coefficient in the high byte, B in the low byte) and offset (C) that turn the raw SNVT value
    /// into the application's value (A × 10^B × (raw + C)).
    /// </summary>
    public struct NVDefinitionInfo
    {
        public int neuronID;
        public int indexInNeuronApplication;
        public int scaling;
        public int offset;
    }

    /// <summary>
    /// The SNVTs of the profile mapped onto the application, one entry per NV in profile order.
    /// </summary>
    public class MappedSNVTsBuilder
    {
        private List<NVDefinitionInfo> m_SNVTs = new List<NVDefinitionInfo>();

        public MappedSNVTsBuilder(IEnumerable<INetworkItem> nvs)
        {
            int neuronID = 0;
            foreach (INetworkItem nv in nvs)
            {
                NVDefinitionInfo info = new NVDefinitionInfo();
                info.neuronID = neuronID++;
                info.indexInNeuronApplication = nv.ExportIndex;
                // Types without coefficients are taken as they are: A 1, B 0, C 0.
                INumericType numeric = nv.Type as INumericType;
                if (numeric != null)
                {
                    info.scaling = ((int)numeric.A_Coef << 8) | (byte)(sbyte)numeric.B_Coef;
                    info.offset = (int)numeric.C_Coef;
                }
                else
                    info.scaling = 1 << 8;
                m_SNVTs.Add(info);
            }
        }

        public int getSNVTsDescTableSize()
        {
            return m_SNVTs.Count;
        }

        internal NVDefinitionInfo this[int index]
        {
            get { return m_SNVTs[index]; }
        }
    }
}
