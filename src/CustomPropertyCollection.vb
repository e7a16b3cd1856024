''' <summary>
''' The properties ExtendedPropertyGrid shows when UseCustomProperties is on.
''' </summary>
Public Class CustomPropertyCollection
    Inherits CollectionBase
End Class
