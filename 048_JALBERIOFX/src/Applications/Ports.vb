' Holds SWPort objects in an untyped inner list and looks one up by channel count, direction and
' port type.
Imports JALBERIO.FX.Devices
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Applications

    ''' <summary>Contains only one SW port collection.</summary>
    Public Class Ports
        Inherits CollectionBase

        Default Public ReadOnly Property Item(ByVal Index As Integer) As SWPort
            Get
                Return CType(InnerList.Item(Index), SWPort)
            End Get
        End Property

        ''' <summary>
        ''' Scans in insertion order and returns the first port whose NumChannel, Direction and Type
        ''' all equal the arguments, or Nothing when none does.
        ''' </summary>
        Public Function Exist(ByVal ch As Short, ByVal dir As JALBERIO.Common.Types.eDirection, ByVal portType As ePortType) As SWPort
            Dim iPort As SWPort
            For Each obj As Object In InnerList
                iPort = DirectCast(obj, SWPort)
                If iPort.NumChannel = ch And iPort.Direction = dir And iPort.Type = portType Then
                    Return iPort
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Appends without checking for a matching port, so Exist returns the earliest of any
        ''' duplicates.
        ''' </summary>
        Public Sub Add(ByVal swPort As SWPort)
            InnerList.Add(swPort)
        End Sub
    End Class
End Namespace
