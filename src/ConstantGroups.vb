''' <summary>
''' Groups two small enumerations: a four-step level and an off/on mode.
''' </summary>
Public Class ConstantGroups
    Public Enum Level
        Zero
        One
        Two
        Three
    End Enum
    Public Enum Mode
        Off
        [On]
    End Enum
End Class
