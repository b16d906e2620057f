''' <summary>
''' Read-only COM view of a single compiler error. PlcErrors.Create copies the line, code, category,
''' description and advanced text from the compiler's error object into the Friend fields, and the
''' properties return them unchanged. Fields that are never filled stay at 0 or an empty string, so
''' a 0 cannot be told apart from a value that was not supplied.
''' </summary>
<ComClass("CB535A53-2525-43fb-AD83-265136A807CA", "852DF013-49C6-4b46-908E-5CF5CEA3A463", "ED8D93A2-510F-4d53-B107-0117B4C4E34B")> _
Public Class PlcError

    Friend Line As Integer = 0
    Friend Code As Integer = 0
    Friend Description As String = ""
    Friend Advanced As String = ""
    Friend Category As Integer = 0

    Public Const ClassId As String = "CB535A53-2525-43fb-AD83-265136A807CA"
    Public Const InterfaceId As String = "852DF013-49C6-4b46-908E-5CF5CEA3A463"
    Public Const EventsId As String = "ED8D93A2-510F-4d53-B107-0117B4C4E34B"

    '''''''''''''''''''''''''''''''''''''''''''''''''''
    'Interface and Properties
    '''''''''''''''''''''''''''''''''''''''''''''''''''
    ReadOnly Property ErrorLine() As Integer
        Get
            ErrorLine = Line
        End Get
    End Property

    ReadOnly Property ErrorCode() As Integer
        Get
            ErrorCode = Code
        End Get
    End Property

    ReadOnly Property ErrorDescription() As String
        Get
            ErrorDescription = Description
        End Get
    End Property

    ReadOnly Property ErrorAdvancedInfo() As String
        Get
            ErrorAdvancedInfo = Advanced
        End Get
    End Property

    ReadOnly Property ErrorCategory() As Integer
        Get
            ErrorCategory = Category
        End Get
    End Property
End Class
