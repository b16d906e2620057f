' Pairs a contact key with the display name shown in lists, since ToString returns the name, and
' derives the contact kind from the key.
Option Strict On
Public Class ContactItem
    Dim _key As String
    Dim _name As String
    Public Sub New(ByVal key As String, ByVal name As String)
        _key = key
        _name = name
    End Sub

    Public ReadOnly Property Key() As String
        Get
            Return (_key)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return (_name)
    End Function


    Public ReadOnly Property [Type]() As eContactType
        Get
            ' Case-sensitive first-letter test: "G1" is a group, "C7" a single contact, and
            ' anything else, including an empty key, is no_contact.
            If _key.StartsWith("G") Then
                Return (eContactType.Group_contact)
            ElseIf _key.StartsWith("C") Then
                Return (eContactType.Single_contact)
            Else
                Return (eContactType.no_contact)
            End If
        End Get
    End Property
End Class
