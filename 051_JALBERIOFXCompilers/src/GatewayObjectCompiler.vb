' Gateway objects compile to a single zero byte and export as an empty string.
Namespace JALBERIO.FX.Compilers

    Public Class GatewayObjectCompiler
        Inherits ObjectCompiler

        Public Overrides Function CompileObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Byte()
            Dim btAppObject(0) As Byte
            Return btAppObject
        End Function

        Public Overrides Function ExportObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As String
            Return ""
        End Function

    End Class

End Namespace
