Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization

Namespace DesignSelection
    ''' <summary>
    ''' Design host for components edited in a property grid, such as the image list of the image
    ''' list editor. Components it creates are sited with a <see cref="ComponentSite" />; it serves
    ''' itself as the designer host, container, change service and name service, and the
    ''' <see cref="SelectionService" />. The first component created is the root component.
    ''' </summary>
    Friend Class DesignHost
        Implements IDesignerHost, IContainer, IComponentChangeService, INameCreationService

        ''' <summary>
        ''' This is the outer service container. The constructor registers this host in it, and
        ''' every IServiceContainer member below forwards to it unchanged.
        ''' </summary>
        Private _services As IServiceContainer
        ''' <summary>
        ''' Components in the order they were added. Contains and Remove find entries through
        ''' Equals, and Dispose destroys them in this order.
        ''' </summary>
        Private _components As New ArrayList()
        ''' <summary>
        ''' Set only by the first Add, while it is still Nothing.
        ''' </summary>
        Private _rootComponent As IComponent
        ''' <summary>
        ''' Open transactions, innermost on top. Only CreateTransaction pushes and only
        ''' OnTransactionClosed pops, and its Count drives InTransaction and the last-transaction
        ''' flags.
        ''' </summary>
        Private _transactions As New Stack()

        Public Event ComponentAdded As ComponentEventHandler Implements IComponentChangeService.ComponentAdded
        Public Event ComponentAdding As ComponentEventHandler Implements IComponentChangeService.ComponentAdding
        Public Event ComponentChanged As ComponentChangedEventHandler Implements IComponentChangeService.ComponentChanged
        Public Event ComponentChanging As ComponentChangingEventHandler Implements IComponentChangeService.ComponentChanging
        Public Event ComponentRemoved As ComponentEventHandler Implements IComponentChangeService.ComponentRemoved
        Public Event ComponentRemoving As ComponentEventHandler Implements IComponentChangeService.ComponentRemoving
        Public Event ComponentRename As ComponentRenameEventHandler Implements IComponentChangeService.ComponentRename

        Public Event Activated As EventHandler Implements IDesignerHost.Activated
        Public Event Deactivated As EventHandler Implements IDesignerHost.Deactivated
        Public Event LoadComplete As EventHandler Implements IDesignerHost.LoadComplete
        Public Event TransactionClosed As DesignerTransactionCloseEventHandler Implements IDesignerHost.TransactionClosed
        Public Event TransactionClosing As DesignerTransactionCloseEventHandler Implements IDesignerHost.TransactionClosing
        Public Event TransactionOpened As EventHandler Implements IDesignerHost.TransactionOpened
        Public Event TransactionOpening As EventHandler Implements IDesignerHost.TransactionOpening

        ''' <summary>
        ''' The services argument must not be Nothing, since it is used at once. After construction,
        ''' GetService for any of the four host interfaces returns this same instance.
        ''' </summary>
        Public Sub New(ByVal services As IServiceContainer)
            _services = services
            _services.AddService(GetType(IDesignerHost), Me)
            _services.AddService(GetType(IContainer), Me)
            _services.AddService(GetType(IComponentChangeService), Me)
            _services.AddService(GetType(INameCreationService), Me)
            ' The selection service asks this host for the change service, so it comes last.
            _services.AddService(GetType(ISelectionService), New SelectionService(Me))
        End Sub

#Region " IDesignerHost "

        ''' <summary>
        ''' Passes an empty name, which Add exempts from the duplicate check, so any number of
        ''' unnamed components can be created.
        ''' </summary>
        Public Function CreateComponent(ByVal componentClass As Type) As IComponent Implements IDesignerHost.CreateComponent
            Return CreateComponent(componentClass, "")
        End Function

        ''' <summary>
        ''' Activator.CreateInstance needs a public parameterless constructor. DirectCast throws
        ''' InvalidCastException if the type is not an IComponent, and that happens before anything
        ''' is added.
        ''' </summary>
        Public Function CreateComponent(ByVal componentClass As Type, ByVal name As String) As IComponent Implements IDesignerHost.CreateComponent
            Dim component As IComponent = DirectCast(Activator.CreateInstance(componentClass), IComponent)
            Add(component, name)
            Return component
        End Function

        ''' <summary>
        ''' Removing first leaves Site as Nothing when Dispose runs, so a Component's own Dispose
        ''' does not call back into Remove. A component that is not in this container is still
        ''' disposed, because Remove simply returns.
        ''' </summary>
        Public Sub DestroyComponent(ByVal component As IComponent) Implements IDesignerHost.DestroyComponent
            Remove(component)
            component.Dispose()
        End Sub

        Public Function CreateTransaction() As DesignerTransaction Implements IDesignerHost.CreateTransaction
            Return CreateTransaction("")
        End Function

        ''' <summary>
        ''' TransactionOpening is raised before the push and TransactionOpened after it. Opening
        ''' handlers therefore still see the previous InTransaction value and description.
        ''' </summary>
        Public Function CreateTransaction(ByVal description As String) As DesignerTransaction Implements IDesignerHost.CreateTransaction
            RaiseEvent TransactionOpening(Me, EventArgs.Empty)
            Dim transaction As New HostTransaction(Me, description)
            _transactions.Push(transaction)
            RaiseEvent TransactionOpened(Me, EventArgs.Empty)
            Return transaction
        End Function

        ''' <summary>
        ''' The closing transaction is still on the stack here, so it is the last one when Count is
        ''' 1. OnTransactionClosing must run before OnTransactionClosed, which pops first and then
        ''' compares with 0. For a single transaction, both events report True.
        ''' </summary>
        Friend Sub OnTransactionClosing(ByVal commit As Boolean)
            RaiseEvent TransactionClosing(Me, New DesignerTransactionCloseEventArgs(commit, _transactions.Count = 1))
        End Sub

        Friend Sub OnTransactionClosed(ByVal commit As Boolean)
            ' Pops the top entry whichever transaction is closing, so transactions are expected to
            ' close innermost first. A pop on an empty stack throws InvalidOperationException.
            _transactions.Pop()
            RaiseEvent TransactionClosed(Me, New DesignerTransactionCloseEventArgs(commit, _transactions.Count = 0))
        End Sub

        Public ReadOnly Property InTransaction() As Boolean Implements IDesignerHost.InTransaction
            Get
                Return _transactions.Count > 0
            End Get
        End Property

        Public ReadOnly Property TransactionDescription() As String Implements IDesignerHost.TransactionDescription
            Get
                ' Returns "" with no transaction open; otherwise returns the description of the
                ' most recently opened one.
                If _transactions.Count = 0 Then Return ""
                Return DirectCast(_transactions.Peek(), DesignerTransaction).Description
            End Get
        End Property

        Public ReadOnly Property Container() As IContainer Implements IDesignerHost.Container
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property RootComponent() As IComponent Implements IDesignerHost.RootComponent
            Get
                Return _rootComponent
            End Get
        End Property

        Public ReadOnly Property RootComponentClassName() As String Implements IDesignerHost.RootComponentClassName
            Get
                ' Needs at least one component to have been added, because _rootComponent is
                ' Nothing before that.
                Return _rootComponent.GetType().FullName
            End Get
        End Property

        Public ReadOnly Property Loading() As Boolean Implements IDesignerHost.Loading
            Get
                Return False
            End Get
        End Property

        Public Sub Activate() Implements IDesignerHost.Activate
            RaiseEvent Activated(Me, EventArgs.Empty)
        End Sub

        ' No designers are loaded for the edited components.
        Public Function GetDesigner(ByVal component As IComponent) As IDesigner Implements IDesignerHost.GetDesigner
            Return Nothing
        End Function

        ''' <summary>
        ''' Type.GetType returns Nothing for a name it cannot resolve. Without an assembly-qualified
        ''' name, it searches only the calling assembly and the core library.
        ''' </summary>
        Public Overloads Function [GetType](ByVal typeName As String) As Type Implements IDesignerHost.GetType
            Return Type.GetType(typeName)
        End Function

#End Region

#Region " IServiceContainer "

        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            ' This lookup also reaches the services this host registered in its constructor, so a
            ' sited component asking for IDesignerHost gets this instance.
            Return _services.GetService(serviceType)
        End Function

        Public Sub AddService(ByVal serviceType As Type, ByVal serviceInstance As Object) Implements IServiceContainer.AddService
            _services.AddService(serviceType, serviceInstance)
        End Sub

        Public Sub AddService(ByVal serviceType As Type, ByVal serviceInstance As Object, ByVal promote As Boolean) Implements IServiceContainer.AddService
            _services.AddService(serviceType, serviceInstance, promote)
        End Sub

        Public Sub AddService(ByVal serviceType As Type, ByVal callback As ServiceCreatorCallback) Implements IServiceContainer.AddService
            _services.AddService(serviceType, callback)
        End Sub

        Public Sub AddService(ByVal serviceType As Type, ByVal callback As ServiceCreatorCallback, ByVal promote As Boolean) Implements IServiceContainer.AddService
            _services.AddService(serviceType, callback, promote)
        End Sub

        Public Sub RemoveService(ByVal serviceType As Type) Implements IServiceContainer.RemoveService
            _services.RemoveService(serviceType)
        End Sub

        Public Sub RemoveService(ByVal serviceType As Type, ByVal promote As Boolean) Implements IServiceContainer.RemoveService
            _services.RemoveService(serviceType, promote)
        End Sub

#End Region

#Region " IContainer "

        Public Sub Add(ByVal component As IComponent) Implements IContainer.Add
            Add(component, "")
        End Sub

        ''' <summary>
        ''' The duplicate check ignores case through ContainsName, so "imagelist1" clashes with
        ''' "ImageList1".
        ''' </summary>
        Public Sub Add(ByVal component As IComponent, ByVal name As String) Implements IContainer.Add
            If name <> "" AndAlso ContainsName(name) Then
                Throw New ArgumentException("已经有一个与这名在容器中的组件。")
            End If
            ' ComponentAdding fires before the component is sited or listed. ComponentAdded fires
            ' only after it is in the list and the root has been chosen.
            RaiseEvent ComponentAdding(Me, New ComponentEventArgs(component))
            Dim site As New ComponentSite(Me, name)
            site.SetComponent(component)
            component.Site = site
            _components.Add(component)
            If _rootComponent Is Nothing Then _rootComponent = component
            RaiseEvent ComponentAdded(Me, New ComponentEventArgs(component))
        End Sub

        Public Sub Remove(ByVal component As IComponent) Implements IContainer.Remove
            ' Components not in this container are ignored without raising events.
            If Not _components.Contains(component) Then Return
            RaiseEvent ComponentRemoving(Me, New ComponentEventArgs(component))
            _components.Remove(component)
            RaiseEvent ComponentRemoved(Me, New ComponentEventArgs(component))
            ' The site is cleared only after ComponentRemoved, so removal handlers can still read
            ' the component's site and name.
            component.Site = Nothing
        End Sub

        Public ReadOnly Property Components() As ComponentCollection Implements IContainer.Components
            Get
                ' Returns a snapshot array; later adds or removes do not change a collection
                ' already returned.
                Return New ComponentCollection(DirectCast(_components.ToArray(GetType(IComponent)), IComponent()))
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Iterates over a copy because DestroyComponent removes each entry from _components,
            ' and enumerating the live ArrayList while it changes would throw.
            For Each component As IComponent In _components.ToArray()
                DestroyComponent(component)
            Next
        End Sub

        Friend Function ContainsName(ByVal name As String) As Boolean
            For Each component As IComponent In _components
                ' Relies on every listed component having a site. Add sets it before listing, and
                ' Remove clears it only after unlisting.
                If String.Equals(component.Site.Name, name, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Friend Sub RenameComponent(ByVal component As IComponent, ByVal oldName As String, ByVal newName As String)
            ' Only raises the event; the stored name is not changed here.
            RaiseEvent ComponentRename(Me, New ComponentRenameEventArgs(component, oldName, newName))
        End Sub

#End Region

#Region " IComponentChangeService "

        Public Sub OnComponentChanging(ByVal component As Object, ByVal member As MemberDescriptor) Implements IComponentChangeService.OnComponentChanging
            RaiseEvent ComponentChanging(Me, New ComponentChangingEventArgs(component, member))
        End Sub

        Public Sub OnComponentChanged(ByVal component As Object, ByVal member As MemberDescriptor, ByVal oldValue As Object, ByVal newValue As Object) Implements IComponentChangeService.OnComponentChanged
            RaiseEvent ComponentChanged(Me, New ComponentChangedEventArgs(component, member, oldValue, newValue))
        End Sub

#End Region

#Region " INameCreationService "

        ' The type name and the first free number, as ImageList1.
        Public Function CreateName(ByVal container As IContainer, ByVal dataType As Type) As String Implements INameCreationService.CreateName
            ' The container argument is not used; names are checked against this host's
            ' components. Example: with ImageList1 and imagelist2 present, index 1 and then 2 are
            ' taken (case-insensitively), so the result is "ImageList3".
            Dim index As Integer = 1
            While ContainsName(dataType.Name & index.ToString)
                index += 1
            End While
            Return dataType.Name & index.ToString
        End Function

        Public Function IsValidName(ByVal name As String) As Boolean Implements INameCreationService.IsValidName
            ' A valid name starts with a letter and is followed only by letters, digits or
            ' underscores. "Image_1" passes, while "1Image", "Image 1" and "" fail. Char.IsLetter
            ' also accepts non-ASCII letters.
            Return name <> "" AndAlso Char.IsLetter(name(0)) AndAlso name.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c)
        End Function

        Public Sub ValidateName(ByVal name As String) Implements INameCreationService.ValidateName
            ' The exception message is just the rejected name.
            If Not IsValidName(name) Then Throw New ArgumentException(name)
        End Sub

#End Region

    End Class

End Namespace
