/*
 * Counts the inputs, outputs and attributes placed in one gateway object against the maximums
 * given at construction. The Can methods only test, while the Increment methods test and count in
 * one step; when the maximum is reached they return false and leave the count unchanged.
 */
namespace JALBERIO.FX.Objects.Gateway
{
    public class GwObjectSimulator
    {
        int m_nNumOutputs;
        int m_nNumAttribs;
        int m_nMaxNumInputs;
        int m_nMaxNumOutputs;
        int m_nMaxNumAttribs;
        /// <summary>
        /// Inputs start at 2 for the Address and Disable inputs that every new gateway object gets,
        /// so with a maximum of 5 only three more inputs fit.
        /// </summary>
        int m_nNumInputs = 2;
        public GwObjectSimulator(int nMaxNumInputs, int nMaxNumOutputs, int nMaxNumAttribs)
        {
            m_nMaxNumInputs = nMaxNumInputs;
            m_nMaxNumOutputs = nMaxNumOutputs;
            m_nMaxNumAttribs = nMaxNumAttribs;
        }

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

        public bool IncrementInputs()
        {
            if (m_nNumInputs < m_nMaxNumInputs)
            {
                m_nNumInputs++;
                return true;
            }
            else
                return false;
        }
        public bool IncrementOutputs()
        {
            if (m_nNumOutputs < m_nMaxNumOutputs)
            {
                m_nNumOutputs++;
                return true;
            }
            else
                return false;
        }
        public bool IncrementAttributes()
        {
            if (m_nNumAttribs < m_nMaxNumAttribs)
            {
                m_nNumAttribs++;
                return true;
            }
            else
                return false;
        }

        #region Non-Public Properties
        internal int InputsCount
        {
            get { return m_nNumInputs; }
        }
        internal int OutputsCount
        {
            get { return m_nNumOutputs; }
        }
        internal int AttributesCount
        {
            get { return m_nNumAttribs; }
        }
        #endregion
    }
}
