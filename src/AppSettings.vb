''' <summary>
''' Holds one public, writable version string, initialized to "v4".
''' </summary>
Module AppSettings
    Public Version As String = "v4"
End Module
