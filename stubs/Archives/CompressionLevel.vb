' Stand-in for the cabinet library's CompressionLevel: the levels a caller may ask of Pack.

Namespace Microsoft.Deployment.Compression

    Public Enum CompressionLevel
        None = 0
        Min = 1
        Normal = 6
        Max = 10
    End Enum

End Namespace
