''' <summary>
''' Reads and selects the rows of the main window's property grid.
''' </summary>
Public Module Grid
    Public Function Root(ByVal main As frmMain) As GridItem
        Dim item As GridItem = main.PropertyGrid1.SelectedGridItem
        ' Walks up from the selected row to the item that has no parent; with no row selected the
        ' result is Nothing.
        While item IsNot Nothing AndAlso item.Parent IsNot Nothing
            item = item.Parent
        End While
        Return item
    End Function

    Public Function Categories(ByVal main As frmMain) As String()
        ' Sorted so that the result does not depend on the order the grid shows.
        Return Root(main).GridItems.Cast(Of GridItem).Select(Function(c) c.Label).OrderBy(Function(l) l).ToArray()
    End Function

    Public Function Labels(ByVal main As frmMain, ByVal category As String) As String()
        Return Root(main).GridItems(category).GridItems.Cast(Of GridItem).Select(Function(i) i.Label).OrderBy(Function(l) l).ToArray()
    End Function

    Public Sub [Select](ByVal main As frmMain, ByVal category As String, ByVal label As String)
        Root(main).GridItems(category).GridItems(label).Select()
        ' Lets the grid handle the new selection before the caller reads it.
        Application.DoEvents()
    End Sub
End Module
