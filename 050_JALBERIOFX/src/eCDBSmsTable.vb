' Names seven SMS table sections, numbered 0 to 6 in order.
Namespace JALBERIO.FX
  Public Enum eCDBSmsTable
    SmsHeader
    SmsDescriptors
    SmsInOutResourceSection
    SmsIncomingEvent
    SmsOutcomingEvent
    SmsStringSection
    SmsVariableInfo
  End Enum
End Namespace
