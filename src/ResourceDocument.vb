Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Reflection
Imports System.Resources
Imports System.Xml

''' <summary>
''' The open resource file. The property grid shows each resource as a ResourcePropertyDescriptor,
''' grouped by the type of its value. Deletions from the toolbar can be undone and redone.
''' </summary>
Public Class ResourceDocument
    Implements ICustomTypeDescriptor

    Private _resources As New PropertyDescriptorCollection(Nothing)
    Private _undoList As New ArrayList()
    Private _undoIndex As Integer = -1
    Private _current As ResourcePropertyDescriptor

    Public IsDirty As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads every entry; a .resx reader also gives each entry's comment. Image lists are listed in
    ''' listView, each item holding its streamer in Tag.
    ''' </summary>
    Public Sub New(ByVal reader As IResourceReader, ByVal listView As ListView)
        If TypeOf reader Is ResXResourceReader Then
            DirectCast(reader, ResXResourceReader).UseResXDataNodes = True
        End If
        Dim entry As IDictionaryEnumerator = reader.GetEnumerator()
        While entry.MoveNext()
            Dim value As Object = entry.Value
            Dim comment As String = ""
            If TypeOf value Is ResXDataNode Then
                comment = DirectCast(value, ResXDataNode).Comment
                value = DirectCast(value, ResXDataNode).GetValue(CType(Nothing, ITypeResolutionService))
            End If
            ' An empty entry has no type of its own.
            _resources.Add(New ResourcePropertyDescriptor(Me, CStr(entry.Key), If(value Is Nothing, GetType(Object), value.GetType), value, comment))
            If TypeOf value Is ImageListStreamer Then
                ' Mono reads a pixel of the first image as the list's back colour, and on writing
                ' makes that colour transparent in each image that starts with it; it is cleared.
                Dim backColorField As FieldInfo = GetType(ImageListStreamer).GetField("back_color", BindingFlags.NonPublic Or BindingFlags.Instance)
                If backColorField IsNot Nothing Then backColorField.SetValue(value, Color.Empty)
                Dim item As ListViewItem = listView.Items.Add(CStr(entry.Key), 0)
                item.Tag = value
            End If
        End While
    End Sub

    Public ReadOnly Property ResCount() As Integer
        Get
            Return _resources.Count
        End Get
    End Property

    Public Property Current() As ResourcePropertyDescriptor
        Get
            Return _current
        End Get
        Set(ByVal value As ResourcePropertyDescriptor)
            _current = value
        End Set
    End Property

    Public ReadOnly Property UndoList() As ArrayList
        Get
            Return _undoList
        End Get
    End Property

    Public ReadOnly Property UndoIndex() As Integer
        Get
            Return _undoIndex
        End Get
    End Property

    ''' <summary>
    ''' A new resource without a value.
    ''' </summary>
    Public Sub Add(ByVal name As String, ByVal type As Type, ByVal comment As String)
        Insert(New ResourcePropertyDescriptor(Me, name, type, comment))
    End Sub

    Public Sub Add(ByVal name As String, ByVal type As Type, ByVal value As Object, ByVal comment As String)
        Insert(New ResourcePropertyDescriptor(Me, name, type, value, comment))
    End Sub

    ''' <summary>
    ''' An imported resource: an image is loaded from fileName, a string takes value.
    ''' </summary>
    Public Sub Add(ByVal name As String, ByVal type As Type, ByVal fileName As String, ByVal value As String)
        Insert(New ResourcePropertyDescriptor(Me, name, type, fileName, CObj(value), ""))
    End Sub

    ' Resource names are unique.
    Private Sub Insert(ByVal descriptor As ResourcePropertyDescriptor)
        If Find(descriptor.ResourceName) IsNot Nothing Then
            Throw New ArgumentException("资源名称必须是唯一的", descriptor.ResourceName)
        End If
        _resources.Add(descriptor)
        _current = descriptor
        IsDirty = True
    End Sub

    ''' <summary>
    ''' Deletes a resource so that Undo can bring it back.
    ''' </summary>
    Public Sub Delete(ByVal descriptor As PropertyDescriptor)
        _resources.Remove(descriptor)
        ' A new deletion drops the deletions that were undone.
        _undoList.RemoveRange(_undoIndex + 1, _undoList.Count - _undoIndex - 1)
        _undoList.Add(descriptor)
        _undoIndex = _undoList.Count - 1
        IsDirty = True
    End Sub

    ''' <summary>
    ''' Deletes a resource that is about to be replaced under the same name; this is not undone.
    ''' </summary>
    Public Sub Delete(ByVal name As String)
        _resources.Remove(Find(name))
        IsDirty = True
    End Sub

    ' Mono's PropertyDescriptorCollection.Find still finds a removed descriptor, so the collection
    ' is searched here.
    Private Function Find(ByVal name As String) As PropertyDescriptor
        Return _resources.Cast(Of PropertyDescriptor).FirstOrDefault(Function(descriptor) descriptor.Name = name)
    End Function

    ''' <summary>
    ''' Brings back the last deleted resource and returns it.
    ''' </summary>
    Public Function Undo() As Object
        Dim descriptor As ResourcePropertyDescriptor = DirectCast(_undoList(_undoIndex), ResourcePropertyDescriptor)
        _resources.Add(descriptor)
        _undoIndex -= 1
        IsDirty = True
        Return descriptor
    End Function

    Public Sub Redo()
        _undoIndex += 1
        _resources.Remove(DirectCast(_undoList(_undoIndex), PropertyDescriptor))
        IsDirty = True
    End Sub

    Public Sub Clear()
        _resources.Clear()
        _undoList.Clear()
        _undoIndex = -1
        _current = Nothing
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Writes every resource; a .resx writer keeps the comments.
    ''' </summary>
    Public Sub WriteResources(ByVal writer As IResourceWriter)
        For Each descriptor As ResourcePropertyDescriptor In _resources
            If TypeOf writer Is ResXResourceWriter Then
                Dim node As New ResXDataNode(descriptor.ResourceName, descriptor.ResourceValue)
                node.Comment = descriptor.ResourceComment
                DirectCast(writer, ResXResourceWriter).AddResource(node)
            Else
                writer.AddResource(descriptor.ResourceName, descriptor.ResourceValue)
            End If
        Next
        writer.Generate()
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Writes the resource list that frmMain.OpenXml reads: a root element with the extension to
    ''' save under, and a Resource element for each resource.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As XmlTextWriter, ByVal extension As String)
        writer.WriteStartDocument()
        writer.WriteStartElement("Resources")
        writer.WriteAttributeString("Extension", extension)
        For Each descriptor As ResourcePropertyDescriptor In _resources
            writer.WriteStartElement("Resource")
            writer.WriteAttributeString("Name", descriptor.ResourceName)
            writer.WriteAttributeString("Type", descriptor.PropertyType.ToString)
            writer.WriteAttributeString("Value", If(TypeOf descriptor.ResourceValue Is String, CStr(descriptor.ResourceValue), ""))
            writer.WriteAttributeString("FileName", If(descriptor.FileName, ""))
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
        writer.WriteEndDocument()
    End Sub

#Region " ICustomTypeDescriptor "

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return _resources
    End Function

    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return _resources
    End Function

    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return Nothing
    End Function

    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

#End Region

End Class
