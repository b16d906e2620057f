/*
 * Event data that carries a service pin message's neuron ID and program ID as public fields.
 */
using System;

namespace JALBERIO.Network.LON
{
    public class ServicePinEventArgs : EventArgs
    {
        public string neuronID;
        public string programID;
        public ServicePinEventArgs(string _neuronID , string _programID)
        {
            neuronID = _neuronID;
            programID = _programID;
        }
    }
}
