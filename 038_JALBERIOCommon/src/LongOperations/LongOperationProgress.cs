using System;

namespace JALBERIO.Common
{
    /// <summary>
    /// Called as a long operation advances. The return value is not used by the operations.
    /// </summary>
    public delegate int LongOperationProgressUpdate(object sender, LongOperationProgressEventArgs progressDetails);

    /// <summary>
    /// Progress of a long operation: a percentage, a description of the current step and a code
    /// telling how to show it (2: the step replaces the last one shown).
    /// </summary>
    [Serializable]
    public class LongOperationProgressEventArgs : EventArgs
    {
        public int progress;
        public string actionDescr;
        public int actionInfo;
    }

    /// <summary>
    /// Progress details filled in by the operation that reports them.
    /// </summary>
    [Serializable]
    public class LongOperationProgress : LongOperationProgressEventArgs
    {
    }
}
