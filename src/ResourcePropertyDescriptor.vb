Imports System.ComponentModel

''' <summary>
''' Presents one entry of a ResourceDocument as a property descriptor. The value is held in this
''' descriptor rather than in the component, and every write through SetValue or ResetValue marks
''' the owning document dirty.
''' </summary>
Public Class ResourcePropertyDescriptor
    Inherits PropertyDescriptor
    ''' <summary>
    ''' One instance, shared by all descriptors, is returned for every bitmap and icon property.
    ''' </summary>
    Private Shared _imageEditor As New BitmapImageEditor

    Private _document As ResourceDocument = Nothing

    Private _resourceName As String = Nothing
    Private _comment As String = Nothing
    Private _value As Object = Nothing
    Private _type As Type = Nothing
    Private _fileName As String = Nothing

    ''' <summary>
    ''' The type is taken from the value, so value must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal resourceHolder As ResourceDocument, ByVal name As String, ByVal value As Object, Optional ByVal comment As String = "")
        Me.New(resourceHolder, name, value.GetType, comment)
        _value = value
        _comment = comment
    End Sub

    Public Sub New(ByVal resourceHolder As ResourceDocument, ByVal name As String, ByVal type As Type, ByVal value As Object, Optional ByVal comment As String = "")
        Me.New(resourceHolder, name, type, comment)
        _value = value
        _comment = comment
    End Sub

    ''' <summary>
    ''' Builds a file-linked entry. When no value is given, it is loaded from fileName for Bitmap,
    ''' Cursor or Icon; any other type leaves the value Nothing.
    ''' </summary>
    Public Sub New(ByVal resourceHolder As ResourceDocument, ByVal name As String, ByVal type As Type, ByVal fileName As String, ByVal value As Object, Optional ByVal comment As String = "")
        Me.New(resourceHolder, name, type, comment)
        _fileName = fileName

        If value IsNot Nothing Then
            ' e.g.  new Icon
            _value = value
        Else
            If type Is GetType(Bitmap) Then
                _value = New Bitmap(fileName)

            ElseIf type Is GetType(Cursor) Then
                _value = New Cursor(fileName)

            ElseIf type Is GetType(Icon) Then
                _value = New Icon(fileName)
            End If
        End If
        _comment = comment
    End Sub

    ''' <summary>
    ''' All other constructors chain to this one. It passes no attributes to PropertyDescriptor.
    ''' </summary>
    Public Sub New(ByVal resourceHolder As ResourceDocument, ByVal name As String, ByVal type As Type, Optional ByVal comment As String = "")
        MyBase.New(name, Nothing)
        _document = resourceHolder
        _resourceName = name
        _type = type
        _comment = comment
    End Sub

    ''' <summary>
    ''' Entries are grouped by their type name; for example, all Bitmap resources share one
    ''' category.
    ''' </summary>
    Public Overrides ReadOnly Property Category() As String
        Get
            Return _type.Name
        End Get
    End Property

    Public Property ResourceName() As String
        Get
            Return _resourceName
        End Get
        Set(ByVal value As String)
            _resourceName = value
        End Set
    End Property

    Public Property ResourceComment() As String
        Get
            Return _comment
        End Get
        Set(ByVal value As String)
            _comment = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    Public Property ResourceValue() As Object
        Get
            Return _value
        End Get
        Set(ByVal value As Object)
            _value = value
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            ' A file-linked entry shows its path, for example "logo [images\logo.png]".
            If _fileName IsNot Nothing Then
                Return _resourceName & " [" & _fileName & "]"
            Else
                Return _resourceName
            End If
        End Get
    End Property

    ''' <summary>
    ''' The component argument of GetValue and SetValue is ignored, because the value is held here.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentType() As Type
        Get
            Return GetType(ResourceDocument)
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType() As Type
        Get
            Return _type
        End Get
    End Property

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        Return False
    End Function

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return _value
    End Function

    ''' <summary>
    ''' Sets the value to Nothing and marks the document dirty, independently of CanResetValue
    ''' returning False.
    ''' </summary>
    Public Overrides Sub ResetValue(ByVal component As Object)
        _document.IsDirty = True
        _value = Nothing
    End Sub

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        _value = value
        _document.IsDirty = True
    End Sub

    ''' <summary>
    ''' Returning False means that no value is ever reported as changed from its default.
    ''' </summary>
    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Bitmap and Icon use the shared image editor; every other type gets whatever editor the base
    ''' class finds.
    ''' </summary>
    Public Overrides Function GetEditor(ByVal editorBaseType As Type) As Object
        If _type Is GetType(Bitmap) OrElse _type Is GetType(Icon) Then
            Return _imageEditor
        End If
        Return MyBase.GetEditor(editorBaseType)
    End Function

End Class
