/*
 * Base for every parameter set: a ParameterChanged event and a FireParameterChanged method that
 * takes the sender object.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine
{
    //--------------------------------------------------------
    public interface IEngineParameters
    //--------------------------------------------------------
    {
        event EventHandler<EventArgs> ParameterChanged;
       
        void FireParameterChanged(object sender);
    }
}
