''' <summary>
''' Octree quantization.
''' </summary>
Friend Module OctreeQuantizer
    ''' <summary>
    ''' All state is module-wide, so one Quantize's tree and palette serve every later lookup until
    ''' Initialize or Quantize runs again.
    ''' </summary>
    Private _nodeCount As Integer
    ''' <summary>
    ''' Chain of freed nodes linked through NextFree; 0 means empty, since index 0 never holds a
    ''' node.
    ''' </summary>
    Private _freeList As Integer
    Private _paletteIndex As Integer
    Private _nodes As OctreeNode()
    Private _palette As PaletteEntry()

    ''' <summary>
    ''' Highest color index in the palette.
    ''' </summary>
    Public ReadOnly Property HighestPaletteIndex() As Integer
        Get
            ' Leaves minus one after Quantize; for example 10 leaves give 9, on a 16-entry palette.
            Return _paletteIndex
        End Get
    End Property

    Private Const NodeBlockMask As Integer = 1023

    ''' <summary>
    ''' Per-level heads of internal nodes that may be merged, indexed by level and linked through
    ''' NextFree; 0 is an empty list, and the size caps maxLevel at 8.
    ''' </summary>
    Private _reducibleNodes(8) As Integer

    ' Add a new color to the tree
    Private Sub AddColor(ByVal nodeIndex As Integer, ByVal level As Integer, ByVal maxLevel As Integer, ByRef leafCount As Integer, ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte)
        ' Level L reads bit 8 - L. Example at level 1: red 200, green 100, blue 150 give index 4
        ' Or 0 Or 1 = 5.
        Dim shift As Integer = 8 - level
        Dim mask As Integer = 1 << shift

        ' Get the index at this level
        Dim index As Integer = ((blue And mask) >> shift << 2) Or ((green And mask) >> shift << 1) Or ((red And mask) >> shift)
        Dim child As Integer

        ' If the next index is not there, create it
        If _nodes(nodeIndex).Children(index) <> 0 Then
            child = _nodes(nodeIndex).Children(index)
        Else
            child = AllocateNode()
            _nodes(nodeIndex).Children(index) = child
            ' For an internal node Count is its number of children; it becomes a pixel count only
            ' when ReduceTree turns the node into a leaf.
            _nodes(nodeIndex).Count += 1
            With _nodes(child)
                .IsLeaf = (level = maxLevel)
                .Count = 0
                .SumRed = 0
                .SumGreen = 0
                .SumBlue = 0
                .NextFree = 0
            End With
        End If

        ' Do we have to go deeper?
        If Not _nodes(child).IsLeaf Then
            ' Queue the node for reduction
            With _nodes(child)
                ' IsQueued stops a node being linked twice, which would make the NextFree chain
                ' loop.
                If Not .IsQueued Then
                    .NextFree = _reducibleNodes(level)
                    _reducibleNodes(level) = child
                    .IsQueued = True
                End If
            End With

            AddColor(child, level + 1, maxLevel, leafCount, red, green, blue)
        Else
            ' This is a leaf
            With _nodes(child)
                If .Count = 0 Then
                    leafCount += 1
                End If

                .Count += 1
                .SumRed += red
                .SumGreen += green
                .SumBlue += blue
            End With
        End If
    End Sub

    ' Search for color
    Public Function FindPaletteIndex(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte) As Byte
        Dim depth As Integer
        Dim sibling As Integer
        Dim parent As Integer
        Dim node As Integer = 1
        Dim shift As Integer
        Dim mask As Integer
        Dim index As Integer

        Do
            ' Depth 0 here matches AddColor's level 1, so both read the same bit at each step.
            shift = 7 - depth
            mask = 1 << shift
            index = ((blue And mask) >> shift << 2) Or ((green And mask) >> shift << 1) Or ((red And mask) >> shift)
            parent = node
            node = _nodes(node).Children(index)
            sibling = 0

            ' If the child is missing, try its siblings
            Do While node = 0
                ' A missing branch falls back to the first existing child in slot order, so
                ' colours unseen by Quantize can still reach a leaf.
                node = _nodes(parent).Children(sibling)
                sibling += 1
                If node = 0 AndAlso sibling = 8 Then
                    ' This is an internal error
                    Return 0
                End If
            Loop

            ' Count levels in search
            depth += 1
        Loop Until _nodes(node).IsLeaf

        ' If found, return the color
        Return CByte(_nodes(node).PaletteIndex)
    End Function

    ''' <summary>
    ''' Replaces a color by its palette color.
    ''' </summary>
    Public Sub FindPaletteColor(ByRef red As Byte, ByRef green As Byte, ByRef blue As Byte)
        Dim depth As Integer
        Dim sibling As Integer
        Dim parent As Integer
        Dim node As Integer = 1
        Dim shift As Integer
        Dim mask As Integer
        Dim index As Integer

        Do
            shift = 7 - depth
            mask = 1 << shift
            index = ((blue And mask) >> shift << 2) Or ((green And mask) >> shift << 1) Or ((red And mask) >> shift)
            parent = node
            node = _nodes(node).Children(index)
            sibling = 0

            ' If the child is missing, try its siblings
            Do While node = 0
                node = _nodes(parent).Children(sibling)
                sibling += 1
                If node = 0 AndAlso sibling = 8 Then
                    Return
                End If
            Loop

            ' Count levels in search
            depth += 1
        Loop Until _nodes(node).IsLeaf

        ' If found, return the color
        index = _nodes(node).PaletteIndex

        red = _palette(index).Red
        green = _palette(index).Green
        blue = _palette(index).Blue
    End Sub

    ' Remove a leaf from the tree
    Private Function ReduceTree(ByRef leafCount As Integer, ByVal maxLevel As Integer) As Boolean
        Dim level As Integer
        Dim removed As Integer
        Dim count As Integer
        Dim sumRed As Long
        Dim sumGreen As Long
        Dim sumBlue As Long
        ' Deepest level first: every deeper list is then empty, so all children merged below are
        ' leaves.
        level = maxLevel

        Do While level >= 1
            If _reducibleNodes(level) <> 0 Then
                Exit Do
            End If

            level -= 1
        Loop

        ' The root is never queued, so up to eight leaves can remain; ReduceTree then returns
        ' False.
        If level <> 0 Then
            Dim node As Integer
            Dim childIndex As Integer

            node = _reducibleNodes(level)
            _reducibleNodes(level) = _nodes(node).NextFree

            For childIndex = 0 To 7
                If _nodes(node).Children(childIndex) <> 0 Then
                    With _nodes(_nodes(node).Children(childIndex))
                        sumRed += .SumRed
                        sumGreen += .SumGreen
                        sumBlue += .SumBlue
                        count += .Count
                    End With

                    FreeNode(_nodes(node).Children(childIndex))
                    removed += 1
                    _nodes(node).Children(childIndex) = 0
                End If
            Next childIndex

            ' Example: merging 3 children into one leaf lowers leafCount by 2.
            leafCount -= (removed - 1)

            With _nodes(node)
                .Count = count
                .IsLeaf = True
                .SumRed = sumRed
                .SumBlue = sumBlue
                .SumGreen = sumGreen
            End With

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Quantizes and writes image indexes.
    ''' </summary>
    Public Sub Quantize(ByVal stride As Integer, ByVal height As Integer, ByVal padding As Integer, ByRef pixels() As Byte, Optional ByVal maxColors As Integer = 236, Optional ByVal maxLevel As Integer = 6)

        Dim leafCount As Integer
        Dim rowOffset As Integer
        Dim columnOffset As Integer
        Dim rootIndex As Integer
        Initialize()

        rowOffset = stride * (height - 1) - 1

        Do
            columnOffset = stride - padding

            Do
                AddColor(1, 1, maxLevel, leafCount, pixels(columnOffset + rowOffset - 2), pixels(columnOffset + rowOffset - 1), pixels(columnOffset + rowOffset))
                ' Reducing after every pixel keeps leaves at maxColors or fewer during the build,
                ' unless nothing is left to merge.
                Do While leafCount > maxColors
                    If Not ReduceTree(leafCount, maxLevel) Then
                        Exit Do
                    End If
                Loop

                columnOffset -= 3
            Loop Until columnOffset <= 0

            rowOffset -= stride
        Loop Until rowOffset < -1

        ' Choose the palette size
        If leafCount <= 16 Then
            leafCount = 16
        Else
            leafCount = 256
        End If

        ' Convert the octree into our color table
        ReDim _palette(leafCount - 1)

        ' Start from the root node
        rootIndex = 1
        ' Depth-first in child-slot order; PaletteIndex is set here, so lookups need Quantize first.
        BuildPalette(_nodes, _palette, _paletteIndex, rootIndex)

        ' Adjust our color index to a 0 based index
        _paletteIndex -= 1
    End Sub

    ' Mark a node as unused
    Private Sub FreeNode(ByVal nodeIndex As Integer)
        _nodes(nodeIndex).NextFree = _freeList
        _freeList = nodeIndex
        _nodes(nodeIndex).IsLeaf = False
        _nodes(nodeIndex).IsQueued = False
        _nodeCount -= 1
    End Sub

    ' Get the next unused node index
    Private Function AllocateNode() As Integer
        ' _nodeCount counts live nodes including the root; with the free list empty it is also the
        ' next fresh index.
        _nodeCount += 1
        Dim node As Integer
        Dim index As Integer
        If _freeList <> 0 Then
            node = _freeList
            _freeList = _nodes(_freeList).NextFree

            For index = 0 To 7
                _nodes(node).Children(index) = 0
            Next index
        Else
            ' If we are expanding, allocate one more table of nodes
            ' Otherwise just return the next index
            If (_nodeCount And NodeBlockMask) = 0 Then
                ' Fires at 1024, 2048 and so on; the upper bound stays 1024 above _nodeCount, e.g.
                ' 2048, then 3072.
                ReDim Preserve _nodes(_nodeCount + NodeBlockMask + 1)

                For index = _nodeCount To _nodeCount + NodeBlockMask + 1
                    ReDim _nodes(index).Children(7)
                Next index

            End If

            node = _nodeCount
        End If

        Return node
    End Function

    ''' <summary>
    ''' Returns the palette color at an index.
    ''' </summary>
    Public Sub GetPaletteColor(ByVal index As Integer, ByRef red As Byte, ByRef green As Byte, ByRef blue As Byte)
        red = _palette(index).Red
        green = _palette(index).Green
        blue = _palette(index).Blue
    End Sub

    ''' <summary>
    ''' Reinitializes the quantizer.
    ''' </summary>
    Public Sub Initialize()
        ReDim _reducibleNodes(8)

        ReDim _nodes(1024)

        For index As Integer = 0 To 1024
            ReDim _nodes(index).Children(7)
        Next index

        _freeList = 0
        _paletteIndex = 0

        ' Index 0 is reserved so that 0 in Children means no child; the root is 1, so the first
        ' AllocateNode returns 2.
        _nodeCount = 1
    End Sub

    ' Convert the nodes in the octree to a palette
    Private Sub BuildPalette(ByRef nodes() As OctreeNode, ByRef palette() As PaletteEntry, ByRef paletteIndex As Integer, ByRef nodeIndex As Integer)

        If nodes(nodeIndex).IsLeaf Then
            Dim count As Integer

            With nodes(nodeIndex)
                count = .Count
                ' Integer division over a count of at least 1; SumRed 300 over 4 pixels gives 75.
                palette(paletteIndex).Red = CByte(.SumRed \ count)
                palette(paletteIndex).Green = CByte(.SumGreen \ count)
                palette(paletteIndex).Blue = CByte(.SumBlue \ count)
                .PaletteIndex = paletteIndex
                paletteIndex += 1
            End With
        Else
            Dim childIndex As Integer
            Dim child As Integer
            For childIndex = 0 To 7
                child = nodes(nodeIndex).Children(childIndex)
                If child > 0 Then
                    BuildPalette(nodes, palette, paletteIndex, child)
                End If
            Next childIndex
        End If
    End Sub

    ''' <summary>
    ''' Octree node.
    ''' </summary>
    Private Structure OctreeNode
        Public IsLeaf As Boolean

        Public IsQueued As Boolean

        Public Count As Integer

        ''' <summary>
        ''' Long, because Integer sums would overflow at about 8.4 million pixels of value 255.
        ''' </summary>
        Public SumRed As Long
        Public SumGreen As Long
        Public SumBlue As Long

        Public Children() As Integer

        ''' <summary>
        ''' Links either the free list or a per-level reducible list.
        ''' </summary>
        Public NextFree As Integer

        Public PaletteIndex As Integer

    End Structure 'OctreeNode

    ''' <summary>
    ''' Color entry.
    ''' </summary>
    Private Structure PaletteEntry
        Public Red As Byte
        Public Green As Byte
        Public Blue As Byte
        Public Reserved As Byte
    End Structure 'PaletteEntry

End Module 'OctreeQuantizer
