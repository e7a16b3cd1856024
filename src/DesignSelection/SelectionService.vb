Imports System.ComponentModel
Imports System.ComponentModel.Design

Namespace DesignSelection
    ''' <summary>
    ''' <para>Keeps track of selected components in the <see cref="DesignHost" />.</para>
    ''' </summary>
    Public Class SelectionService

        Implements ISelectionService

        Public Event SelectionChanging As EventHandler Implements ISelectionService.SelectionChanging

        Public Event SelectionChanged As EventHandler Implements ISelectionService.SelectionChanged

        Private _host As IDesignerHost = Nothing
        ''' <summary>
        ''' Index 0 is the primary selection; the code below inserts at 0 to promote a component.
        ''' </summary>
        Private _selection As ArrayList = New ArrayList()

        Public Sub New(ByVal host As IDesignerHost)
            MyBase.New()
            _host = host
            _selection = New ArrayList()

            ' Subscribe to component removal so that removed components leave the selection.
            Dim ccs As IComponentChangeService = CType(host.GetService(GetType(IComponentChangeService)), IComponentChangeService)
            ' The host must supply IComponentChangeService; otherwise this line throws.
            AddHandler ccs.ComponentRemoved, AddressOf OnComponentRemoved
        End Sub 'New

        ''' <summary>
        ''' <para>Gets a collection of <see cref="IComponent" /> objects.  These components
        ''' are the currently selected objects.</para>
        ''' </summary>
        Public Function GetSelectedComponents() As ICollection Implements ISelectionService.GetSelectedComponents
            If Not (_selection Is Nothing) Then
                ' A copy, so callers cannot change the selection through it.
                Return _selection.ToArray()
            End If
            Return Nothing
        End Function 'GetSelectedComponents

        Friend Sub RaiseSelectionChanging(ByVal e As EventArgs)
            RaiseEvent SelectionChanging(Me, e)
        End Sub 'RaiseSelectionChanging

        Friend Sub RaiseSelectionChanged(ByVal e As EventArgs)
            RaiseEvent SelectionChanged(Me, e)
        End Sub 'RaiseSelectionChanged

        ''' <summary>
        ''' <para>Gets the first selected component in the collection of currently
        ''' selected components.</para>
        ''' </summary>
        Public ReadOnly Property PrimarySelection() As [Object] Implements ISelectionService.PrimarySelection
            Get
                If Not (_selection Is Nothing) Then
                    If _selection.Count > 0 Then
                        Return _selection.Item(0)
                    End If
                    Return Nothing
                End If
                Return Nothing
            End Get
        End Property 'PrimarySelection

        ''' <summary>
        ''' <para>Gets the count of the group of currently selected components.</para>
        ''' </summary>
        Public ReadOnly Property SelectionCount() As Integer Implements ISelectionService.SelectionCount
            Get
                If Not (_selection Is Nothing) Then
                    Return _selection.Count
                End If
                Return 0
            End Get
        End Property 'SelectionCount

        ''' <summary>
        ''' <para>Gets a value indicating whether the given component is
        ''' currently selected.</para>
        ''' </summary>
        Public Function GetComponentSelected(ByVal component As [Object]) As Boolean Implements ISelectionService.GetComponentSelected
            Return _selection.Contains(component)
        End Function 'GetComponentSelected

        ''' <summary>
        ''' <para>Sets the currently selected set of components to the components in
        ''' the given collection provided they can all be selected.</para>
        ''' </summary>
        Public Sub SetSelectedComponents(ByVal components As ICollection, ByVal selectionType As SelectionTypes) Implements ISelectionService.SetSelectedComponents

            Dim controlPushed As Boolean = False
            Dim shiftPushed As Boolean = False

            ' Invoke the SelectionChanging event before making any changes; external elements can change
            ' the selectedControls collection and we don't want our own code to interfere with whatever
            ' they're doing

            RaiseEvent SelectionChanging(Me, EventArgs.Empty)

            ' SelectionChanging has already fired, even if nothing ends up changing. An empty or
            ' missing collection selects the root component.
            If components Is Nothing OrElse components.Count = 0 Then
                Dim comps As IComponent() = {_host.RootComponent}
                components = New ComponentCollection(comps)
            End If

            ' The following is intended to emulate the selection semantics of VS.Net.

            If ((selectionType And SelectionTypes.Click) = SelectionTypes.Click) Then
                ' ctrl state
                controlPushed = (Control.ModifierKeys And Keys.Control) = Keys.Control
                ' shift state
                shiftPushed = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
            End If

            ' Modifier keys are read only for Click selections. Example on [A, B]: clicking B
            ' alone gives [B, A]; clicking C gives [C]; Ctrl-clicking A on [B, A] gives [B];
            ' Ctrl-clicking C then gives [C, B].
            If selectionType <> SelectionTypes.Replace Then
                ' Only a single unselected component clears the selection; a single selected one
                ' keeps the rest and moves to the front.
                If Not controlPushed And Not shiftPushed And components.Count = 1 Then
                    For Each aComp As Object In components
                        If Not (_selection.Contains(aComp)) Then
                            ' remove all
                            _selection.Clear()
                        End If
                    Next aComp
                End If
                ' go through this collection.
                For Each newComponent As Object In components
                    ' make sure this isn't null.
                    If newComponent IsNot Nothing Then
                        ' With Ctrl or Shift each component toggles: a new one becomes primary and
                        ' a selected one is removed, which can leave the selection empty.
                        If Not (controlPushed Or shiftPushed) Then
                            If Not (_selection.Contains(newComponent)) Then
                                _selection.Add(newComponent)
                            Else
                                ' make this item the primary selection.
                                _selection.Remove(newComponent)
                                _selection.Insert(0, newComponent)
                            End If
                        Else
                            If Not (_selection.Contains(newComponent)) Then
                                _selection.Insert(0, newComponent)
                            Else
                                _selection.Remove(newComponent)
                            End If
                        End If
                    End If
                Next

            Else
                ' Replace discards the old selection and keeps the given order, skipping Nothing
                ' and duplicates.
                _selection.Clear()
                For Each newComponent As Object In components
                    If Not (newComponent Is Nothing) And Not (_selection.Contains(newComponent)) Then
                        _selection.Add(newComponent)
                    End If
                Next
            End If
            ' Invoke the SelectionChanged change events
            Try
                ' A handler exception is shown in a message box and not rethrown; the selection
                ' change stays in place.
                RaiseEvent SelectionChanged(Me, EventArgs.Empty)
            Catch
                MsgBox("Why am I getting an error when raising the SelectionChanged event?", MsgBoxStyle.Exclamation)
            End Try
        End Sub 'SetSelectedComponents

        Public Sub SetSelectedComponents(ByVal components As ICollection) Implements ISelectionService.SetSelectedComponents
            ' Without a type, the given set replaces the old one.
            SetSelectedComponents(components, SelectionTypes.Replace)
        End Sub 'SetSelectedComponents

        Friend Sub OnComponentRemoved(ByVal sender As Object, ByVal e As ComponentEventArgs)
            ' Events fire only when the removed component was selected.
            If _selection.Contains(e.Component) Then
                ' we're about to remove this object from the selection. Notify any listeners
                ' exactly what's being done.
                RaiseSelectionChanging(EventArgs.Empty)
                _selection.Remove(e.Component)
                ' Refilling with the root keeps PrimarySelection from returning Nothing after the
                ' last selected component goes.
                If SelectionCount = 0 Then
                    ' reset back to root component.
                    _selection.Add(_host.RootComponent)
                End If
                RaiseSelectionChanged(EventArgs.Empty)
            End If
        End Sub 'OnComponentRemoved

    End Class 'SelectionService

End Namespace
