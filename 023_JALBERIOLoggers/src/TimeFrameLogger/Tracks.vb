Imports System.Collections

Namespace TimeFrameLogger

    Public Class Tracks
        Inherits CollectionBase

        ''' <summary>
        ''' Represents the method that will handle the Removed event.
        ''' </summary>
        ''' <param name="trackIndex">The index of the removed track.</param>
        Public Delegate Sub RemovedHandler(ByVal trackIndex As Integer)
        ''' <summary>
        '''  Raises when a track is removed from the collection.
        ''' </summary>
        ''' <remarks>This event is needed by the Session to update the timeframes.</remarks>
        Public Event Removed As RemovedHandler

        ''' <summary>
        ''' Represents the method that will handle the added event.
        ''' </summary>
        ''' <param name="item">The added track.</param>
        Public Delegate Sub AddedEventHandler(ByVal item As Track)
        ''' <summary>
        ''' Raised when a track is added.
        ''' </summary>
        Public Event Added As AddedEventHandler
        ''' <summary>
        ''' Friend and Shadows, so outside code cannot add tracks through the base list. Each add
        ''' raises Added.
        ''' </summary>
        Friend Shadows Sub Add(ByVal item As Track)
            MyBase.List.Add(item)
            OnAdd(item)
        End Sub

        Protected Overridable Sub OnAdd(ByVal item As Track)
            ' Exceptions from Added handlers are swallowed, so a failing handler cannot make the
            ' add report an error after the track is already stored.
            Try
                RaiseEvent Added(item)
            Catch
            End Try
        End Sub

        Default Public ReadOnly Property item(index As Integer) As Track
            Get
                Return DirectCast(Me.List.Item(index), Track)
            End Get
        End Property

        ''' <summary>
        ''' Matches by Key rather than by reference. The returned position is the track index that
        ''' frames use.
        ''' </summary>
        Friend Function IndexOf(ByVal item As ILoggedItem) As Integer
            Dim ix As Integer = 0
            For Each trk As Track In List
                If trk.Item IsNot Nothing AndAlso trk.Item.Key = item.Key Then
                    Return ix
                End If
                ix += 1
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Raised only for single removals. CollectionBase.Clear goes through OnClear and does not
        ''' raise Removed.
        ''' </summary>
        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
            RaiseEvent Removed(index)
        End Sub

    End Class

End Namespace
