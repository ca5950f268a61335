' Shared helper functions for the form, each forwarding to one property, method or runtime
' function on a Windows Forms control, a C1 preview object, an XML attribute map, a paper size or
' a file handle, and returning whatever that member yields. The generic type parameters only
' narrow which argument types compile, and the work is the single forwarded statement. No helper
' keeps state between calls, so they may be called in any order.
Namespace PrintPreview
Partial Friend NotInheritable Class CodeTreeForm
    Inherits System.Windows.Forms.Form

    ' Stands for a hidden string: the text is made from the numbers that name it.
    Friend Shared Function ReadCachedText(ByVal key As Integer, ByVal id As Integer, ByVal marker As Char) As String
        ' The text is "s" followed by id Xor key in decimal, so key 5 and id 3 give 0101 Xor 0011
        ' = 0110, which is "s6"; the same pair always yields the same text.
        Return "s" & (id Xor key)
    End Function

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' SelectedNode is Nothing while no node in the tree is selected.
    ''' </summary>
    Friend Shared Function GetSelectedTreeNode(Of T0 As System.Windows.Forms.TreeView)(tree As T0, key1 As Short, key2 As Short) As System.Windows.Forms.TreeNode
        Return tree.SelectedNode
    End Function

    Friend Shared Function GetListCount(Of T0 As System.Collections.ArrayList)(list As T0, key1 As Short, key2 As Short) As Integer
        Return list.Count
    End Function

    Friend Shared Function GetTableCells(Of T0 As C1.C1Preview.RenderTable)(table As T0, key1 As Integer, key2 As Char) As C1.C1Preview.TableCellCollection
        Return table.Cells
    End Function

    Friend Shared Sub SetConnectingLines(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(source As T0, value As Boolean, key1 As Char, key2 As Char)
        source.DrawConnectingLines = value
    End Sub

    ''' <summary>
    ''' T0 only has to be a reference type, so a file name that is not a String still compiles, but
    ''' DirectCast throws InvalidCastException at run time.
    ''' </summary>
    Friend Shared Sub OpenFile(Of T0 As Class)(fileNumber As Integer, fileName As T0, mode As OpenMode, access As OpenAccess, share As OpenShare, recordLength As Integer, key1 As Short, key2 As Short)
        FileOpen(fileNumber, DirectCast(CObj(fileName), String), mode, access, share, recordLength)
    End Sub

    ''' <summary>
    ''' Both values are boxed and compared with Equals, so their types matter: an Integer 1 and a
    ''' Long 1 compare False, and a first value of Nothing throws NullReferenceException.
    ''' </summary>
    Friend Shared Function AreEqual(Of T0, T1)(value1 As T0, value2 As T1, key1 As Integer, key2 As Char) As Boolean
        Return CObj(value1).Equals(CObj(value2))
    End Function

    Friend Shared Sub SetTextColor(Of T0 As C1.C1Preview.Style)(style As T0, color As System.Drawing.Color, key1 As Char, key2 As Char)
        style.TextColor = color
    End Sub

    Friend Shared Function ComputePower(x As Double, y As Double, key1 As Integer, key2 As Short) As Double
        Return Math.Pow(x, y)
    End Function

    Friend Shared Function ConvertToText(Of T0)(value As T0, key1 As Short, key2 As Integer) As String
        Return CStr(CObj(value))
    End Function

    Friend Shared Sub RefreshControl(Of T0 As System.Windows.Forms.Control)(control As T0, key1 As Char, key2 As Short)
        control.Refresh()
    End Sub

    Friend Shared Sub SetToolBarDock(Of T0 As System.Windows.Forms.ToolBar)(toolBar As T0, dock As System.Windows.Forms.DockStyle, key1 As Short, key2 As Integer)
        toolBar.Dock = dock
    End Sub

    ''' <summary>
    ''' Negative values show in two's complement, so -1 gives "FFFFFFFF" while 255 gives "FF".
    ''' </summary>
    Friend Shared Function ConvertToHex(value As Integer, key1 As Short, key2 As Short) As String
        Return Hex(value)
    End Function

    Friend Shared Function FocusControl(Of T0 As System.Windows.Forms.Control)(control As T0, key1 As Integer, key2 As Integer) As Boolean
        Return control.Focus()
    End Function

    ''' <summary>
    ''' As in OpenFile, a panelName that is not a String passes the constraint but fails the
    ''' DirectCast at run time.
    ''' </summary>
    Friend Shared Sub SetPanelName(Of T0 As Class, T1 As System.Windows.Forms.StatusBarPanel)(panel As T1, panelName As T0, key1 As Short, key2 As Short)
        panel.Name = DirectCast(CObj(panelName), String)
    End Sub

    Friend Shared Sub SetPanelWidth(Of T0 As System.Windows.Forms.StatusBarPanel)(panel As T0, width As Integer, key1 As Short, key2 As Integer)
        panel.Width = width
    End Sub

    Friend Shared Function GetPaperRawKind(Of T0 As System.Drawing.Printing.PaperSize)(paper As T0, key1 As Char, key2 As Short) As Integer
        Return paper.RawKind
    End Function

    Friend Shared Function GetNamedItem(ByVal attributes As System.Xml.XmlNamedNodeMap, ByVal name As String, ByVal key1 As Integer, ByVal key2 As Integer) As System.Xml.XmlNode
        ' Nothing when there is no attribute of that name.
        Return attributes.GetNamedItem(name)
    End Function

    ''' <summary>
    ''' Holds two flags and a TextScanner reference; the empty constructor leaves them False, False
    ''' and Nothing until a caller assigns them.
    ''' </summary>
    Friend NotInheritable Class ResourceTables
        Friend isEnabled As Boolean
        Friend isVisible As Boolean
        Friend table As TextScanner

        Friend Sub New()
        End Sub
    End Class

End Class
End Namespace
