' Extends the WinForms PropertyGrid by reaching its private grid view through reflection, using
' either the .NET field names or Mono's, so the splitter between labels and values can be moved
' and fitted to the widest property label. A Nothing _labelWidthField marks the Mono layout and
' switches SetSplitterPosition, FitSplitterToLabels and SelectedObject to their Mono paths.
' Refresh and AutoFitSplitter call FitSplitterToLabels, which measures the labels and hands the
' width to SetSplitterPosition. The grid also keeps a CustomPropertyCollection that
' UseCustomProperties puts on display. It restyles the grid's own ToolStrip as either flat or a
' gradient derived from BackColor.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design

Public Class ExtendedPropertyGrid

    'custom properties
    Protected customProperties As CustomPropertyCollection
    Protected _useCustomProperties As Boolean
    Protected _autoFitSplitter As Boolean

    'reflected properties, to move the splitter automatically
    Protected _gridView As Object
    Protected _allGridEntriesField As FieldInfo
    Protected _labelWidthField As FieldInfo
    ''' <summary>
    ''' Holds the first ToolStrip among the grid's child controls, or Nothing if there is none.
    ''' </summary>
    Protected _gridToolStrip As ToolStrip = Nothing
    Protected _flatToolbar As Boolean

    Public Sub New()
        InitializeComponent()

        Me.customProperties = New CustomPropertyCollection()

        'System.Windows.Forms.PropertyGridInternal.PropertyGridView; Mono names the field property_grid_view
        Dim gridViewName As String = If(GetType(PropertyGrid).GetField("gridView", BindingFlags.NonPublic Or BindingFlags.Instance) Is Nothing, "property_grid_view", "gridView")
        _gridView = GetType(PropertyGrid).InvokeMember(gridViewName, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.GetField, Nothing, Me, Nothing)
        ' GetField returns Nothing rather than throwing when a field is missing. A Nothing
        ' _labelWidthField is what the other members test to choose the Mono path.
        _allGridEntriesField = _gridView.GetType().GetField("allGridEntries", BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.NonPublic)
        _labelWidthField = _gridView.GetType().GetField("labelWidth", BindingFlags.DeclaredOnly Or BindingFlags.NonPublic Or BindingFlags.Instance)

        For Each ctrl As Control In Me.Controls
            If TypeOf ctrl Is ToolStrip Then
                _gridToolStrip = TryCast(ctrl, ToolStrip)
                Exit For
            End If
        Next
        If _gridToolStrip IsNot Nothing Then
            ' _flatToolbar is still False at this point, so the gradient renderer applies until
            ' FlatToolbar is set.
            ApplyRenderer(_flatToolbar)
        End If
    End Sub

    ''' <summary>
    ''' loc is in pixels from the left edge. On Mono it is turned into a fraction of the grid view's
    ''' width, so 150 on a 600-pixel view gives 0.25.
    ''' </summary>
    Public Sub SetSplitterPosition(ByVal loc As Integer)
        If _labelWidthField Is Nothing Then
            ' Mono's grid view places its splitter by a share of its width.
            _gridView.GetType().InvokeMember("SplitterPercent", BindingFlags.SetProperty Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, _gridView, New [Object]() {loc / CType(_gridView, Control).Width})
            Return
        End If
        ' On .NET, the grid view's private MoveSplitterTo takes the pixel position directly.
        _gridView.GetType().InvokeMember("MoveSplitterTo", BindingFlags.InvokeMethod Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, _gridView, New [Object]() {loc})
    End Sub

    Public Overloads Overrides Sub Refresh()
        ' The base refresh runs first so the entries are current before their labels are measured.
        MyBase.Refresh()
        If _autoFitSplitter Then
            Me.FitSplitterToLabels(32)
        End If
    End Sub

    Protected Sub FitSplitterToLabels(Optional ByVal extraBorder As Integer = 32)
        Dim allitems As IEnumerable
        If _allGridEntriesField IsNot Nothing Then
            allitems = DirectCast(Me._allGridEntriesField.GetValue(_gridView), GridItemCollection)
        Else
            ' Mono's grid view keeps no such list: the root item holds the categories, and they
            ' hold the properties.
            Dim root As GridItem = DirectCast(GetType(PropertyGrid).InvokeMember("RootGridItem", BindingFlags.GetProperty Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, Me, Nothing), GridItem)
            If root Is Nothing Then Return
            ' Flattens two levels only: each top item's children followed by the item itself.
            ' Anything nested deeper is not measured.
            allitems = root.GridItems.Cast(Of GridItem).SelectMany(Function(category) category.GridItems.Cast(Of GridItem).Concat({category}))
        End If

        If allitems Is Nothing Then Return

        ' Reading Handle creates the window handle if it does not exist yet.
        Dim g As Graphics = Graphics.FromHwnd(Me.Handle)

        Dim itemWidth As Integer = 0
        Dim maxWidth As Integer = 0
        For Each item As GridItem In allitems
            ' Category rows and other non-property rows do not count toward the width.
            If item.GridItemType <> GridItemType.Property Then
                Continue For
            End If

            ' Label width in the grid's font plus extraBorder, rounded by CInt: 80.4 plus 32 gives
            ' 112.4, which becomes 112.
            itemWidth = CInt(g.MeasureString(item.Label, Me.Font).Width + extraBorder)
            If itemWidth > maxWidth Then maxWidth = itemWidth
        Next
        g.Dispose()

        ' With no property rows, maxWidth stays 0 and that value is passed on as the position.
        SetSplitterPosition(maxWidth)
    End Sub

    Protected Sub ApplyRenderer(ByVal flat As Boolean)
        If flat Then
            _gridToolStrip.Renderer = New ToolStripSystemRenderer()
        Else
            ' Every color is derived from BackColor, so the toolbar matches the grid's back color
            ' at the time of the call. A later BackColor change shows only after ApplyRenderer
            ' runs again.
            Dim toolColors As New ColorTable2()
            toolColors.UseSystemColors = False
            ' The border color comes from frmMain.BlendColors mixing BackColor with gray. The
            ' gradient end then mixes BackColor with that border color.
            toolColors.BorderColor = frmMain.BlendColors(Me.BackColor, System.Drawing.Color.Gray, 50)
            toolColors.GradientBeginColor = ControlPaint.Light(BackColor)
            toolColors.GradientMiddleColor = BackColor
            toolColors.GradientEndColor = frmMain.BlendColors(Me.BackColor, toolColors.BorderColor, 100)
            toolColors.StatusStripBeginColor = Me.BackColor
            toolColors.StatusStripEndColor = Me.BackColor
            toolColors.ImageMarginBeginColor = Me.BackColor
            toolColors.ImageMarginEndColor = toolColors.GradientEndColor
            toolColors.MenuBorderColor = toolColors.BorderColor
            toolColors.SeparatorDarkColor = toolColors.GradientEndColor
            toolColors.ImageMarginMiddleColor = toolColors.GradientBeginColor
            toolColors.MenuStripEndColor = toolColors.GradientEndColor
            toolColors.MenuStripBeginColor = toolColors.GradientMiddleColor
            toolColors.SelectedBorderColor = toolColors.BorderColor
            toolColors.PressedBorderColor = toolColors.GradientEndColor
            toolColors.DropDownBackgroundColor = toolColors.GradientBeginColor
            toolColors.PressedGradientBeginColor = toolColors.GradientBeginColor
            toolColors.PressedGradientMiddleColor = toolColors.GradientMiddleColor
            toolColors.PressedGradientEndColor = toolColors.GradientEndColor
            toolColors.ContentPanelBeginColor = toolColors.StatusStripBeginColor
            toolColors.ContentPanelEndColor = toolColors.StatusStripEndColor

            _gridToolStrip.Renderer = New ToolStripProfessionalRenderer(toolColors)
        End If
    End Sub


    ''' <summary>
    ''' Windows reads the object's properties anew when the same object is set again, which the
    ''' callers rely on after each change; Mono's grid ignores that, so there it is cleared first.
    ''' Mono also selects the default entry without raising SelectedGridItemChanged, so it is raised here.
    ''' </summary>
    Public Shadows Property SelectedObject() As Object
        Get
            Return MyBase.SelectedObject
        End Get
        Set(ByVal value As Object)
            ' A different object, or Nothing, is assigned directly without the clearing step.
            If _labelWidthField Is Nothing AndAlso value IsNot Nothing AndAlso value Is MyBase.SelectedObject Then MyBase.SelectedObject = Nothing
            MyBase.SelectedObject = value
            ' The event is raised with Nothing as the previous item, so handlers see no old
            ' selection.
            If _labelWidthField Is Nothing AndAlso MyBase.SelectedGridItem IsNot Nothing Then OnSelectedGridItemChanged(New SelectedGridItemChangedEventArgs(Nothing, MyBase.SelectedGridItem))
        End Set
    End Property

    <Category("Behavior"), Description("Set the collection of the CustomProperty. Set ShowCustomProperties to True to enable it.")> _
    Public ReadOnly Property Properties() As CustomPropertyCollection
        Get
            ' The same collection instance, created in the constructor, is kept for the grid's
            ' whole lifetime.
            Return customProperties
        End Get
    End Property

    <DefaultValue(False), Category("Behavior"), Description("Move automatically the splitter to better fit all the properties shown.")> _
     Public Property AutoFitSplitter() As Boolean
        Get
            Return Me._autoFitSplitter
        End Get
        Set(ByVal value As Boolean)
            ' Turning it on fits the splitter at once; turning it off leaves the splitter where it
            ' is.
            Me._autoFitSplitter = value
            If value Then
                Me.FitSplitterToLabels(32)
            End If
        End Set
    End Property

    <DefaultValue(False), Category("Behavior"), Description("Use the custom properties collection.")> _
    Public Property UseCustomProperties() As Boolean
        Get
            Return Me._useCustomProperties
        End Get
        Set(ByVal value As Boolean)
            ' Only switching on changes the grid, going through the shadowing SelectedObject so
            ' the Mono reread applies. Switching off keeps the custom collection selected until
            ' another object is set.
            If value Then
                Me.SelectedObject = Me.customProperties
            End If
            Me._useCustomProperties = value
        End Set
    End Property

    <Category("Appearance")> _
    <DefaultValue(False)> _
    <System.ComponentModel.Description("Draw a flat toolbar")> _
    Public Property FlatToolbar() As Boolean
        Get
            Return _flatToolbar
        End Get
        Set(ByVal Value As Boolean)
            _flatToolbar = Value
            ' The renderer is replaced at once, so the toolbar restyles as soon as the property
            ' changes.
            ApplyRenderer(_flatToolbar)
        End Set
    End Property
End Class
