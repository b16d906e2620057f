/*
 * A hardware port that adds a pin number, a channel type and an optional sequence of signal type
 * IDs to the base port's name, direction and channel number. The four constructors set different
 * subsets of these. A field that a constructor does not set keeps its default, so NumPin is 0 and
 * SignalTypeIDs is null.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Collections.Generic;

using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.Common.Devices;
using JALBERIO.Common.Services;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;

using JALBERIO.FX.Common;

[Serializable()]
public class HWPort : BasePort
{
    private short mshNumPin;

    private IEnumerable<string> maSignalTypeIDs;

    public HWPort(string name, eDirection direction, eChannelType type) : base(name, direction) { m_ChannelType = type; }

    /// <summary>
    /// Unlike the other three constructors, this one does not assign m_ChannelType.
    /// </summary>
    public HWPort(string name, eDirection direction, short numChannel, short numPin) : base(name, direction, numChannel) { mshNumPin = numPin; }

    public HWPort(string Name, eDirection Direction, short NumChannel, short NumPin, eChannelType Type) : base(Name, Direction, NumChannel) { mshNumPin = NumPin; m_ChannelType = Type; }

    public HWPort(
        string Name,
        eDirection Direction,
        short NumChannel,
        short NumPin,
        eChannelType Type,
        IEnumerable<string> SignalTypeIDs
        )
        : base(Name, Direction, NumChannel)
    {
        mshNumPin = NumPin;
        m_ChannelType = Type;
        // The caller's sequence is stored as is, so later changes to it show through
        // SignalTypeIDs.
        maSignalTypeIDs = SignalTypeIDs;
    }

    public short NumPin
    {
        get { return mshNumPin; }
    }
    
    public IEnumerable<string> SignalTypeIDs
    {
        get
        {
            return maSignalTypeIDs;
        }
    }
}
