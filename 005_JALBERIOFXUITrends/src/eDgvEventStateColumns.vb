' Two column keys, each tied by EnumAttribute to a text; declared order gives them values 0 and 1.
Imports JALBERIO.Common.Utilities

Friend Enum eDgvEventStateColumns

    <EnumAttribute("User Name")>
    UserName

    <EnumAttribute("Send UI")>
    SendUI
End Enum
