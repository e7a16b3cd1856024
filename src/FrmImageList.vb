''' <summary>
''' Form hosting PropertyGrid1, which is refreshed on Load. DeepClone copies any serializable object
''' graph by writing it with BinaryFormatter into a memory stream, rewinding, and reading a new
''' graph back.
''' </summary>
Public Class frmImageList

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Function DeepClone(ByVal source As Object) As Object
        Dim objMemStream As New System.IO.MemoryStream(1000)
        Dim objBinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

        objBinaryFormatter.Serialize(objMemStream, source)
        objMemStream.Seek(0, System.IO.SeekOrigin.Begin)

        DeepClone = objBinaryFormatter.Deserialize(objMemStream)
        objMemStream.Close()
    End Function

    Private Sub frmImageList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.PropertyGrid1.Refresh()
    End Sub

End Class
