' A thread-backed FIFO of time frames. A background thread started in the constructor takes items
' off one at a time and raises DequeuedElement for each, so handlers run on that thread rather
' than the caller's. Enqueue and Dequeue share a mutex, and Enqueue resumes the thread after
' adding an item. Dispose sets the stop flag and resumes the thread, which then leaves its loop
' and closes the mutex.
Imports System
Imports System.Threading
Imports System.Collections
Imports System.Runtime.InteropServices

Imports JALBERIO.Common.Threading

Imports JALBERIO.Loggers.TimeFrameLogger

<ComVisible(False)> _
Public Class TimeFrameQueue
   Inherits Queue
   Implements IDisposable

   Public Delegate Sub DequeuedElementEventHandler(ByVal tf As TimeFrame)
   Public Event DequeuedElement As DequeuedElementEventHandler

   Private mtQueue As Mutex
   Private thQueue As Thread
   Private disposed As Boolean
   Private CloseQueueThread As Boolean
   Private suspendQueue As New SuspendRequestor

   Private Sub QueueThread()
      While Not CloseQueueThread

         Thread.Sleep(1)

         'Informo, cioè raise, tutti coloro che hanno dichiarato la coda.
         If Me.Count > 0 Then

            'estrarre la coda
            Dim o As Object = Dequeue()

            ' Only TimeFrame objects may be enqueued; anything else makes this cast throw on the
            ' queue thread.
            Dim tF As TimeFrame = CType(o, TimeFrame)
            RaiseEvent DequeuedElement(tF)
         Else
            ' With nothing queued, the thread suspends until the next Resume from Enqueue or
            ' Dispose.
            suspendQueue.Suspend()
         End If

      End While

      ' The queue thread is the last user of the mutex, so it releases the handle on exit.
      mtQueue.Close()

   End Sub


   Public Sub New()
      MyBase.New()

      disposed = False
      CloseQueueThread = False

      '------------------------
      ' Sezione Thread Watch
      '------------------------
      mtQueue = New Mutex
      thQueue = New Thread(AddressOf QueueThread)
      thQueue.Name = "Queue Logger Thread"

      'Faccio partire il thread
      thQueue.Start()
   End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Dim priority As Boolean = False
        If (disposing And Not (Me.disposed)) Then
            Me.disposed = True

            CloseQueueThread = True
            ' Resume is needed after setting the flag; otherwise a suspended thread would never
            ' see the flag and would not exit.
            suspendQueue.Resume()
        End If

    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


   Public Overrides Sub Enqueue(ByVal obj As Object)
      mtQueue.WaitOne()
      MyBase.Enqueue(obj)
      mtQueue.ReleaseMutex()
      suspendQueue.Resume()
   End Sub

   Public Overrides Function Dequeue() As Object
      Dim obj As Object
      mtQueue.WaitOne()
      obj = MyBase.Dequeue()
      mtQueue.ReleaseMutex()
      Return obj
   End Function

End Class
