''' <summary>
''' Represents a skin file; the full name is passed unchanged to ApplFile.
''' </summary>
Public Class ApplSkin
    Inherits ApplFile

#Region " Private members "

#End Region

#Region " Constructors "

    Public Sub New(ByVal fullName As String)
        MyBase.New(fullName)
    End Sub
#End Region

End Class
