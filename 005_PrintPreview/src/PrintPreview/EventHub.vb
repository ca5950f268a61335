Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace PrintPreview
    Friend NotInheritable Class EventHub

        ''' <summary>
        ''' Each handler delegate takes its argument ByRef, so a handler can overwrite the value it
        ''' receives and later handlers of the same event see the overwritten value; nothing in
        ''' RaiseHandlers reads these variables after the events.
        ''' </summary>
        Friend Delegate Sub StartHandler(ByRef count As Short)
        Friend Delegate Sub ChangeHandler(ByRef value As String)
        Friend Delegate Sub ProgressHandler(ByRef source As String)
        Friend Delegate Sub FinishHandler(ByRef status As CodeExtractor.ConnectStatus)

        ''' <summary>
        ''' RaiseEvent on an event with no subscribers does nothing, so RaiseHandlers works even
        ''' when only some of the four events have handlers.
        ''' </summary>
        Friend Event Started As StartHandler
        Friend Event Changed As ChangeHandler
        Friend Event Progress As ProgressHandler
        Friend Event Finished As FinishHandler

        ''' <summary>
        ''' Runs once, before the first instance or shared member of this type is used.
        ''' </summary>
        Shared Sub New()
            ' If Bootstrapper.Initialize throws, the exception surfaces as a
            ' TypeInitializationException, and later uses of this type fail the same way.
            Bootstrapper.Initialize()
        End Sub

        ''' <summary>
        ''' Events fire only if MatchesEntry accepts the pair and one of the two ReadRecord attempts
        ''' succeeds; otherwise nothing is raised.
        ''' </summary>
        Friend Sub RaiseHandlers(ByVal value As String, ByVal source As String)
            Dim entryDate As DateTime
            Dim entryCount As Short
            Dim status As CodeExtractor.ConnectStatus
            ' Each call builds its own ConfigReader, so no reader state carries over between
            ' calls.
            Dim reader As ConfigReader = New ConfigReader()
            If reader.MatchesEntry(source, value) Then
                ' The first lookup wins. The order is always Changed, Progress, Started, Finished.
                If reader.ReadRecord(source, TokenParser.DecodeCachedString(3, 667824870, Nothing), value, 8890, entryDate, entryCount) Then
                    RaiseEvent Changed(value)
                    RaiseEvent Progress(source)
                    RaiseEvent Started(entryCount)
                    ' The status goes into a local so it can be passed ByRef to Finished; Primary
                    ' marks the first lookup and Secondary the fallback.
                    status = CodeExtractor.ConnectStatus.Primary
                    RaiseEvent Finished(status)
                ElseIf reader.ReadRecord(source, Tokenizer.ReadTableString(7, 8849643, Nothing, 4), value, 8891, entryDate, entryCount) Then
                    RaiseEvent Changed(value)
                    RaiseEvent Progress(source)
                    RaiseEvent Started(entryCount)
                    status = CodeExtractor.ConnectStatus.Secondary
                    RaiseEvent Finished(status)
                End If
            End If
            reader = Nothing
        End Sub

        ''' <summary>
        ''' AddHandler appends the delegate, so adding the same handler twice makes it run twice per
        ''' event; RemoveHandler drops one matching entry and does nothing if there is none.
        ''' </summary>
        Friend Sub AddStartHandler(ByVal handler As StartHandler)
            AddHandler Started, handler
        End Sub

        Friend Sub RemoveStartHandler(ByVal handler As StartHandler)
            RemoveHandler Started, handler
        End Sub

        Friend Sub AddChangeHandler(ByVal handler As ChangeHandler)
            AddHandler Changed, handler
        End Sub

        Friend Sub RemoveChangeHandler(ByVal handler As ChangeHandler)
            RemoveHandler Changed, handler
        End Sub

        Friend Sub AddProgressHandler(ByVal handler As ProgressHandler)
            AddHandler Progress, handler
        End Sub

        Friend Sub RemoveProgressHandler(ByVal handler As ProgressHandler)
            RemoveHandler Progress, handler
        End Sub

        Friend Sub AddFinishHandler(ByVal handler As FinishHandler)
            AddHandler Finished, handler
        End Sub

        Friend Sub RemoveFinishHandler(ByVal handler As FinishHandler)
            RemoveHandler Finished, handler
        End Sub

        ''' <summary>
        ''' Only SelectedImageIndex changes, so the image shown for the unselected node stays as it
        ''' was; key1 and key2 are not used.
        ''' </summary>
        Friend Shared Sub SetTreeNodeImage(Of T0 As TreeNode)(ByVal node As T0, ByVal imageIndex As Integer, ByVal key1 As Short, ByVal key2 As Integer)
            node.SelectedImageIndex = imageIndex
        End Sub

        ''' <summary>
        ''' The selector is (key2 Xor key1) - 13. For example, 5 Xor 8 = 13 gives 0 (directory), 0
        ''' Xor 14 gives 1 (name without extension), and anything else gives Nothing.
        ''' </summary>
        Friend Shared Function GetPathPart(Of T0 As Class)(ByVal fileName As T0, ByVal key1 As Short, ByVal key2 As Short) As String
            Dim result As String = Nothing
            Select Case (key2 Xor key1) - 13
                Case 0
                    ' A fileName that is not a String throws InvalidCastException here.
                    result = Path.GetDirectoryName(DirectCast(CObj(fileName), String))
                ' The Case 0 cast rule holds here too, and Path.GetFileNameWithoutExtension strips
                ' only the last extension, so "a.b.txt" gives "a.b".
                Case 1
                    result = Path.GetFileNameWithoutExtension(DirectCast(CObj(fileName), String))
                ' Any other key pair, such as 1 and 1 giving -13, yields Nothing without touching
                ' fileName.
                Case Else
                    result = Nothing
            End Select
            Return result
        End Function

        ''' <summary>
        ''' key1 and key2 are ignored, and the array holds the enum's values ordered by their
        ''' underlying numbers.
        ''' </summary>
        Friend Shared Function GetEnumValues(Of T0 As Type)(ByVal enumType As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Array
            ' A type that is not an enum throws ArgumentException.
            Return [Enum].GetValues(enumType)
        End Function

        Friend Shared Sub FlushRender(Of T0 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal render As T0, ByVal key1 As Integer, ByVal key2 As Char)
            render.Flush()
        End Sub

        ''' <summary>
        ''' Count includes group 0 for the whole match, so a pattern with two capture groups gives
        ''' 3.
        ''' </summary>
        Friend Shared Function CountGroups(Of T0 As GroupCollection)(ByVal groups As T0, ByVal key1 As Short, ByVal key2 As Char) As Integer
            Return groups.Count
        End Function

        ''' <summary>
        ''' A fileName that is not a String throws InvalidCastException at the cast, before the file
        ''' is touched.
        ''' </summary>
        Friend Shared Sub ApplyFileAttributes(Of T0 As Class)(ByVal fileName As T0, ByVal attributes As FileAttributes, ByVal key1 As Short, ByVal key2 As Short)
            ' Replaces the file's whole attribute set rather than adding to it.
            File.SetAttributes(DirectCast(CObj(fileName), String), attributes)
        End Sub

        ''' <summary>
        ''' An index of -1 clears the selection, while any index outside the item range throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Friend Shared Sub SetComboIndex(Of T0 As ComboBox)(ByVal combo As T0, ByVal index As Integer, ByVal key1 As Short, ByVal key2 As Char)
            combo.SelectedIndex = index
        End Sub

        ''' <summary>
        ''' key1 and key2 are ignored, and only BorderStyle changes.
        ''' </summary>
        Friend Shared Sub SetLabelBorder(Of T0 As Label)(ByVal target As T0, ByVal style As BorderStyle, ByVal key1 As Char, ByVal key2 As Char)
            target.BorderStyle = style
        End Sub

    End Class
End Namespace
