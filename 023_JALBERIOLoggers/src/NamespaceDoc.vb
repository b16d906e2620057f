''' <summary>
''' Loggers namespace documentation.
''' </summary>
Friend Class NamespaceDoc
End Class

Namespace TimeFrameLogger
    ''' <summary>
    ''' TimeFrameLogger namespace documentation.
    ''' </summary>
    Friend Class NamespaceDoc
    End Class
End Namespace
