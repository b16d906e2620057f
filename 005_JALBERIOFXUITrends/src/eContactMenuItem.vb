' Context menu entries, each tied by EnumAttribute to its text; Tags shows as Notification Tags.
Imports JALBERIO.Common.Utilities

Friend Enum eContactMenuItem

    <EnumAttribute("Notification Tags")>
    Tags

    <EnumAttribute("Cut")>
    Cut

    <EnumAttribute("Copy")>
    Copy

    <EnumAttribute("Paste")>
    Paste

    <EnumAttribute("Select All")>
    SelectAll

End Enum
