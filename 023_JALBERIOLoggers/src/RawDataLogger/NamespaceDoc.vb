' Declares an empty, assembly-internal class in the RawDataLogger namespace.
Namespace RawDataLogger
    Friend Class NamespaceDoc
    End Class
End Namespace
