/*
 * Holds a type string and firmware-version string, plus a physical channel count that is read once
 * in the constructor from the firmware element's Channels child and exposed through
 * SupportChannel.
 */
using System;
using System.Xml.XPath;

namespace JALBERIO.FX.UI.NetworkViewer
{
    public class IOMDevData
    {
        private string _fwVersion;
        private string _iomType;
     
        private int _numSupportedChannels;
       

        private XPathNavigator _FwVersionNav;
   

        public IOMDevData (string iomType, XPathNavigator FwVersionNav)
        {
            _FwVersionNav = FwVersionNav;
            _iomType = iomType;
            _fwVersion = FwVersionNav.GetAttribute ("Id", "");
            _initDataStructure();
        }

        public int SupportChannel
        {
            get { return _numSupportedChannels; }
        }

        private void _initDataStructure()
        {
            
            XPathNodeIterator channelIterator = _FwVersionNav.Select ("Channels");
            channelIterator.MoveNext ();
            // Only the first Channels child is read. An absent PhysicalChannels attribute gives an
            // empty string, which Convert.ToInt32 rejects with a FormatException.
            _numSupportedChannels = Convert.ToInt32 (channelIterator.Current.GetAttribute ("PhysicalChannels", ""));
            
            
        }

    }
}
