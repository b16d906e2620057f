' Wraps the full path of an application file, derives its folder and base name from that path, and
' loads an optional icon stored beside it under the same base name. Subclasses use Path and Name
' in the same way to find other sibling files.
Imports System.IO

Public MustInherit Class ApplFile

#Region "Constants"

    Private Const ICON_EXTENSION As String = ".ico"

#End Region

    Private msFullName As String

#Region "Constructor"

    Public Sub New(ByVal fullName As String)
        Me.msFullName = fullName
    End Sub

#End Region

#Region "Working methods"

    Public Function GetIcon() As Icon

        Dim icoFileName As String
        Dim icoFileInfo As FileInfo


        ' For C:\Apps\Shop.apt this looks for C:\Apps\Shop.ico. When there is no icon it returns
        ' Nothing rather than raising an error.
        icoFileName = IO.Path.Combine(Me.Path, Me.Name + ICON_EXTENSION)
        icoFileInfo = New FileInfo(icoFileName)

        If icoFileInfo.Exists Then
            Return New Icon(icoFileName)
        Else
            Return Nothing
        End If

    End Function

#End Region

#Region "Properties"

    Public ReadOnly Property Name() As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(msFullName)
        End Get
    End Property

    Public ReadOnly Property Path() As String
        Get
            Return Left(msFullName, msFullName.LastIndexOf(IO.Path.DirectorySeparatorChar))
        End Get
    End Property

    Public ReadOnly Property FullName() As String
        Get
            Return Me.msFullName
        End Get
    End Property

#End Region
End Class
