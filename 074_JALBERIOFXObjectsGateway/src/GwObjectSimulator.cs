/*
 * Counts how many inputs, outputs and attributes have been placed in one gateway object and
 * compares each count with that object's limit. GwObjectManager uses the CanAdd methods to decide
 * when to open a new object, and calls the Increment methods as items are placed.
 */
namespace JALBERIO.FX.Objects.Gateway
{
    public class GwObjectSimulator
    {
        private int m_nNumInputs     = 0;
        private int m_nNumOutputs    = 0;
        private int m_nNumAttribs    = 0;
        private int m_nMaxNumInputs  = 0;
        private int m_nMaxNumOutputs = 0;
        private int m_nMaxNumAttribs = 0;

        /// <summary>
        /// Takes the limits the object read from the DBase; an object made with the address
        /// constructor has limits of 0.
        /// </summary>
        public GwObjectSimulator(GatewayObject oGatewayObject)
        {
            m_nMaxNumInputs  = oGatewayObject.InputLimit;
            m_nMaxNumOutputs = oGatewayObject.OutputLimit;
            m_nMaxNumAttribs = oGatewayObject.AttributeLimit;

        }

        public GwObjectSimulator(int nMaxNumInputs, int nMaxNumOutputs, int nMaxNumAttribs)
        {
            m_nMaxNumInputs  = nMaxNumInputs;
            m_nMaxNumOutputs = nMaxNumOutputs;
            m_nMaxNumAttribs = nMaxNumAttribs;
       }

        /// <summary>
        /// The comparison is strict: with a limit of 3 and 3 already counted it returns false, and
        /// a limit of 0 never allows an item.
        /// </summary>
        public bool CanAddInput()
        {
            return m_nNumInputs < m_nMaxNumInputs;
        }

        public bool CanAddOutput()
        {
            return m_nNumOutputs < m_nMaxNumOutputs;
        }

        public bool CanAddAttribute()
        {
            return m_nNumAttribs < m_nMaxNumAttribs;
        }

        /// <summary>
        /// At the limit, the count is left unchanged and false is returned, so the count never
        /// exceeds the maximum; the output and attribute Increment methods follow the same rule.
        /// </summary>
        public bool IncrementInputs()
        {
            if (m_nNumInputs >= m_nMaxNumInputs)
                return false;

            m_nNumInputs++;

            return true;
        }
        
        public bool IncrementOutputs()
        {
            if (m_nNumOutputs >= m_nMaxNumOutputs)
                return false;

            m_nNumOutputs++;

            return true;
        }

        public bool IncrementAttributes()
        {
            if (m_nNumAttribs >= m_nMaxNumAttribs)
                return false;

            m_nNumAttribs++;

            return true;
        }

        public int InputsCount
        {
            get
            {
                return m_nNumInputs;
            }
        }

        public int OutputsCount
        {
            get
            {
                return this.m_nNumOutputs;
            }
        }

        public int AttributesCount
        {
            get
            {
                return this.m_nNumAttribs;
            }
        }
    }        
}
