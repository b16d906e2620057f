Namespace JALBERIO.FX.Compilers.Objects.Interfaces

    Public Interface IObjectCompilingInfo
        ReadOnly Property FwID() As Short
        ReadOnly Property TestMode() As Short
        ''' <summary>
        ''' A mutable List, so an object's points can be added through this property after the
        ''' object is built.
        ''' </summary>
        ReadOnly Property Items() As List(Of ItemCompilingInfo)
    End Interface

    Public Interface IBoxFlowTestCompiler
        ''' <summary>
        ''' Takes every object of the list and returns their compiled bytes as one array.
        ''' </summary>
        Function Compile(ByVal objsInfo As List(Of IObjectCompilingInfo)) As Byte()
    End Interface

End Namespace
