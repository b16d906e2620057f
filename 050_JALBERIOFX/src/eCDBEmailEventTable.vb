' Names the two e-mail event sections: header 0 and descriptors 1.
Namespace JALBERIO.FX
  Public Enum eCDBEmailEventTable
    EmailEventHeader
    EmailEventDescriptors
  End Enum

End Namespace
