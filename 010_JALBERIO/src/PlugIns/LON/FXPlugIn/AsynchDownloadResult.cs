using System;

namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    #region Delegate Asynchronous Call
    /// <summary>
    /// This delegate handles the call to all the connector objects, they are available in an array so 
    /// this delegate acts on array to invoke the method.
    /// </summary>
    /// <param name="target"></param>
    /// <param name="methodName"></param>
    /// <param name="parameters"></param>
    /// <returns></returns>
    public delegate object CallAll(object target, string methodName, object[] parameters);
    #endregion

    #region Delegate of asynch result 
    /// <summary>
    /// Defines the delegate for raising event of process completion.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="operationResult"></param>
    public delegate void AsynchDownloadResult(object sender, LonPlugInOperationStatus operationResult);
    #endregion
}
