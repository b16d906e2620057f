Imports Xunit

' The plug-ins keep process-wide state (the events manager singleton, FactoryRepository, DBConnections): one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests need of FX Builder: its database and a user for the plug-in's modal window (the test's action runs
''' on the window once it is shown).
''' </summary>
Friend Module Host

    Friend ReadOnly DataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")

    ''' <summary>
    ''' Runs action on the first open form of type T once the modal call has shown it; fails the test if no such form
    ''' appears within 20 seconds.
    ''' </summary>
    Friend Sub WhenShown(Of T As Form)(ByVal action As Action(Of T))
        Dim timer As New Timer()
        Dim started As DateTime = DateTime.Now
        timer.Interval = 100
        AddHandler timer.Tick, Sub()
                                   Dim form As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   If form IsNot Nothing AndAlso form.Visible Then
                                       timer.Stop()
                                       action(form)
                                   ElseIf (DateTime.Now - started).TotalSeconds > 20 Then
                                       timer.Stop()
                                       For Each open As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                           open.Close()
                                       Next
                                   End If
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' The control of the form with this name, at any depth.
    ''' </summary>
    Friend Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).First(), T)
    End Function

End Module
