Imports System.Reflection

''' <summary>The mouse as the window system brings it to a control (also built into Simulator.VBTests).</summary>
Friend Module Mouse

    ''' <summary>
    ''' A click (left unless told) in the middle of this place of the control, by the mouse messages that bring it.
    ''' </summary>
    Friend Sub Click(ByVal control As Control, ByVal place As Drawing.Rectangle, Optional ByVal right As Boolean = False)
        Dim at As New IntPtr((place.Y + place.Height \ 2) << 16 Or (place.X + place.Width \ 2))
        For Each code As Integer In If(right, {&H200, &H204, &H205}, {&H200, &H201, &H202})
            GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, _
                New Object() {Message.Create(control.Handle, code, New IntPtr(If(code = &H200, 0, If(right, 2, 1))), at)})
        Next
    End Sub

End Module
