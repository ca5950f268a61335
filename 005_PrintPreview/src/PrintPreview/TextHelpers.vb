' Shared generic helpers, each of which forwards exactly one framework call or property access to
' its first argument and returns the result unchanged. Parameters constrained only to Class are
' cast through Object to String, so passing any other reference type fails at run time with an
' InvalidCastException rather than at compile time. The helpers keep no state of their own, so
' they can be called in any order.
Namespace PrintPreview
    Friend NotInheritable Class TextHelpers
        Inherits System.Collections.DictionaryBase

        ''' <summary>
        ''' String.Replace substitutes every ordinal occurrence, so "a-b-c" with "-" and "+" yields
        ''' "a+b+c". A null oldValue raises ArgumentNullException, and an empty one raises
        ''' ArgumentException.
        ''' </summary>
        Friend Shared Function ReplaceText(Of T0 As Class, T1 As Class, T2 As Class)(ByVal text As T2, ByVal oldValue As T1, ByVal newValue As T0, ByVal key1 As Char, ByVal key2 As Char) As String
            Return DirectCast(CObj(text), String).Replace(DirectCast(CObj(oldValue), String), DirectCast(CObj(newValue), String))
        End Function

        Friend Shared Function GetNodeTag(Of T0 As System.Windows.Forms.TreeNode)(ByVal node As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Object
            Return node.Tag
        End Function

        ''' <summary>
        ''' File.OpenText reads the file as UTF-8 and throws FileNotFoundException if the path does
        ''' not exist. The caller owns the returned reader and must dispose it.
        ''' </summary>
        Friend Shared Function OpenTextFile(Of T0 As Class)(ByVal path As T0, ByVal key1 As Integer, ByVal key2 As Short) As System.IO.StreamReader
            Return System.IO.File.OpenText(DirectCast(CObj(path), String))
        End Function

        ''' <summary>
        ''' Char.IsLetter throws ArgumentOutOfRangeException unless index lies between 0 and the
        ''' string length minus 1.
        ''' </summary>
        Friend Shared Function IsLetterAt(Of T0 As Class)(ByVal text As T0, ByVal index As Integer, ByVal key1 As Integer, ByVal key2 As Integer) As Boolean
            Return Char.IsLetter(DirectCast(CObj(text), String), index)
        End Function

        Friend Shared Function GetCultureName(Of T0 As System.Globalization.CultureInfo)(ByVal culture As T0, ByVal key1 As Char, ByVal key2 As Char) As String
            Return culture.Name
        End Function

        Friend Shared Sub SetUserQuota(Of T0 As System.Security.Permissions.IsolatedStoragePermission)(ByVal permission As T0, ByVal quota As Long, ByVal key1 As Short, ByVal key2 As Char)
            ' UserQuota is the byte limit that the permission grants for isolated storage.
            permission.UserQuota = quota
        End Sub

        Friend Shared Sub DrawDivider(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal preview As T0, ByVal color As System.Drawing.Color, ByVal size As Short, ByVal key1 As Integer, ByVal key2 As Short)
            preview.DrawDividerLine(color, size)
        End Sub

        Friend Shared Function ReadStream(Of T0 As System.IO.Stream)(ByVal stream As T0, ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer, ByVal key1 As Short, ByVal key2 As Integer) As Integer
            ' Stream.Read may return fewer bytes than count, and it returns 0 at the end of the
            ' stream, so callers must loop until they have the bytes they need.
            Return stream.Read(buffer, offset, count)
        End Function

        Friend Shared Function ToByteArray(Of T0 As System.IO.MemoryStream)(ByVal stream As T0, ByVal key1 As Integer, ByVal key2 As Short) As Byte()
            ' ToArray copies the stream's whole contents, whatever its current Position.
            Return stream.ToArray()
        End Function

        Friend Shared Sub SetBackColor(Of T0 As System.Windows.Forms.ButtonBase)(ByVal button As T0, ByVal color As System.Drawing.Color, ByVal key1 As Integer, ByVal key2 As Short)
            button.BackColor = color
        End Sub

        Friend Shared Sub SetAnchor(Of T0 As System.Windows.Forms.Control)(ByVal control As T0, ByVal anchor As System.Windows.Forms.AnchorStyles, ByVal key1 As Char, ByVal key2 As Short)
            control.Anchor = anchor
        End Sub

        Friend Shared Sub SetReadOnly(Of T0 As System.Windows.Forms.TextBoxBase)(ByVal textBox As T0, ByVal value As Boolean, ByVal key1 As Integer, ByVal key2 As Short)
            textBox.ReadOnly = value
        End Sub

        Friend Shared Function GetAsciiCode(Of T0 As Class)(ByVal text As T0, ByVal key1 As Char, ByVal key2 As Short) As Integer
            ' Asc looks only at the first character, so "AB" gives 65. An empty string raises
            ' ArgumentException.
            Return Asc(DirectCast(CObj(text), String))
        End Function

        Friend Shared Function GetPrintStyle(Of T0 As C1.C1Preview.C1PrintDocument)(ByVal document As T0, ByVal key1 As Short, ByVal key2 As Integer) As C1.C1Preview.Style
            Return document.Style
        End Function

        Friend Shared Function GetPaperName(Of T0 As System.Drawing.Printing.PaperSize)(ByVal paperSize As T0, ByVal key1 As Integer, ByVal key2 As Short) As String
            Return paperSize.PaperName
        End Function

        ''' <summary>
        ''' With LayoutKind.Auto the runtime chooses the field layout, so this structure cannot be
        ''' marshaled to unmanaged code.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Auto)>
        Friend Structure TocHolder
            Friend Toc As C1.C1Preview.RenderToc
        End Structure

    End Class
End Namespace
