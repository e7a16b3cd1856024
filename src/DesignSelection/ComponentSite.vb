Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization

Namespace DesignSelection
    ''' <summary>
    ''' Site of a component on the design surface.
    ''' </summary>
    Friend Class ComponentSite

        Implements IServiceProvider, ISite, IDictionaryService

        ''' <summary>
        ''' 所拥有的根 <see cref="DesignHost" />
        ''' </summary>
        Private _host As IDesignerHost = Nothing
        ''' <summary>
        ''' 这个 <see cref="ISite" /> 是对哪个 <see cref="IComponent" />.
        ''' </summary>
        Private _component As IComponent = Nothing
        ''' <summary>
        ''' Created on first SetValue; until then GetKey and GetValue return Nothing.
        ''' </summary>
        Private _values As Hashtable = Nothing
        ''' <summary>
        ''' <para>
        ''' Gets or sets the name of the site; this is the name of the component that
        ''' it is associated with.
        ''' </para>
        ''' </summary>
        Private _name As String = ""

        ''' <summary>
        ''' The component is attached later by SetComponent; renaming before that throws.
        ''' </summary>
        Public Sub New(ByVal newhost As IDesignerHost, ByVal newname As [String])
            MyBase.New()
            _host = newhost
            _name = newname
        End Sub 'New

        Public ReadOnly Property Component() As IComponent Implements ISite.Component
            Get
                Return _component
            End Get
        End Property 'Component

        Public ReadOnly Property Container() As IContainer Implements ISite.Container
            Get
                Return _host.Container
            End Get
        End Property 'Container

        Public ReadOnly Property DesignMode() As Boolean Implements ISite.DesignMode
            Get
                Return True
            End Get
        End Property 'DesignMode

        Public Property Name() As [String] Implements ISite.Name
            Get
                Return _name
            End Get
            Set(ByVal Value As [String])
                ' The host must be a DesignHost. A name already in the container throws and leaves
                ' the old name in place.
                If Value <> _name Then
                    If Not CType(_host, DesignHost).ContainsName(Value) Then
                        ' Cache off the old name and let the host know about the rename
                        Dim oldName As [String] = _name
                        ' Changing is raised before the name changes, and Changed after the host
                        ' has renamed, with both the old and new names.
                        Dim pd As MemberDescriptor = TypeDescriptor.CreateProperty(_component.[GetType](), "Name", GetType([String]), Nothing)
                        CType(_host, DesignHost).OnComponentChanging(Component, pd)
                        _name = Value
                        CType(_host, DesignHost).RenameComponent(Component, oldName, _name)
                        CType(_host, DesignHost).OnComponentChanged(Component, pd, oldName, _name)
                    Else
                        Throw New ArgumentException("已经有一个与这名在容器中的组件。")
                    End If
                End If
            End Set
        End Property 'Name

        ''' <summary>
        ''' Returns this site as the dictionary service, otherwise the host's service.
        ''' </summary>
        Public Function GetService(ByVal serviceType As Type) As [Object] Implements IServiceProvider.GetService
            ' Each site answers for its own dictionary; every other service comes from the host.
            If serviceType.Equals(GetType(IDictionaryService)) Then
                Return Me
            End If
            Return _host.GetService(serviceType)
        End Function 'GetService

        ''' <summary>
        ''' 设置在 <see cref="ISite" /> 对象上的相应组件.
        ''' </summary>
        Friend Sub SetComponent(ByVal component As IComponent)
            _component = component

            ' A name given to the constructor is kept; an empty one is generated through the
            ' host's INameCreationService, without change events.
            If _name = "" Then
                Dim ncs As INameCreationService = CType(GetService(GetType(INameCreationService)), INameCreationService)
                _name = ncs.CreateName(_host.Container, component.[GetType]())
            End If
        End Sub 'SetComponent

        Public Function GetKey(ByVal [value] As [Object]) As Object Implements IDictionaryService.GetKey
            If _values Is Nothing Then Return Nothing
            Return FindKey([value])
        End Function 'GetKey

        Private Function FindKey(ByVal target As Object) As Object
            Dim de As IDictionaryEnumerator = _values.GetEnumerator()
            While de.MoveNext()
                ' Matches by reference; when several keys share a value, the hashtable's
                ' enumeration order decides which key is returned.
                If de.Value Is target Then
                    Return de.Key
                End If
            End While
            Return Nothing
        End Function 'FindKey

        Public Function GetValue(ByVal key As [Object]) As Object Implements IDictionaryService.GetValue
            If _values Is Nothing Then Return Nothing
            Return _values(key)
        End Function 'GetValue

        Public Sub SetValue(ByVal key As [Object], ByVal [value] As [Object]) Implements IDictionaryService.SetValue
            If _values Is Nothing Then
                _values = New Hashtable()
            End If
            ' Storing Nothing removes the key, so GetValue returns Nothing for it either way.
            If value IsNot Nothing Then
                _values(key) = [value]
            Else
                _values.Remove(key)
            End If
        End Sub 'SetValue

    End Class 'ComponentSite

End Namespace
