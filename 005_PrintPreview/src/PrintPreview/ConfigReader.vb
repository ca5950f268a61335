Option Compare Text
Option Explicit On

Namespace PrintPreview
Friend NotInheritable Class ConfigReader
#Region " Code "
    ''' <summary>
    ''' Returns True only when the key splits into five parts and the checksum of the company joined
    ''' with the first four parts equals the fifth part read as hex; any exception gives False.
    ''' </summary>
    Friend Function MatchesEntry( _
    ByVal key As String, _
    ByVal company As String _
    ) As Boolean

        Dim parts() As String
        Dim keySum As Long
        Dim valid As Boolean
        Dim result As Boolean = True
        Try
            ReDim parts(0)
            If Not SplitParts(key, parts) Then
                result = False
            Else
                ' The company comes first in the joined text, so the same four parts under a
                ' different company give a different sum.
                keySum = Me.Checksum(Tokenizer.TransformText(TraceLogger2.JoinLines(New String() {company, parts(0), parts(1), parts(2), parts(3)}, 690, ChrW(762)), ChrW(586), 540), 0)
                valid = keySum = Me.ParseHex(parts(4))
                ' IsDisabled returns False for every input, so the result here rests only on the
                ' checksum match.
                result = valid And Not IsDisabled(CodeRenderer.GetExecutablePath(ChrW(429), 467))
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    Friend Function ReadRecord( _
    ByVal key As String, _
    ByVal company As String, _
    ByRef messageId As String, _
    ByRef modStrings As Integer, _
    Optional ByRef expireDate As Date = #1/1/2001#, _
    Optional ByRef licenseType As Long = 0 _
    ) As Boolean

        Dim index As Integer
        Dim parts() As String
        Dim keySum As Long
        Dim partSum As Long
        Dim runningSum As Long
        Dim companySum As Long
        ' Kept as the text passed to ShowError if anything in the Try block throws.
        Dim message As String = ResourceLookup.ႠႠ(Nothing, Nothing, 1348464048, 4)
        Dim result As Boolean = True

        Try
            ReDim parts(0)
            If Not SplitParts(key, parts) Then
                Return False
            End If

            ' The first check seeds the checksum with the transformed messageId rather than the
            ' company; a mismatch sets the result to False but processing continues so the ByRef
            ' outputs can still be filled.
            keySum = Me.Checksum(TraceLogger2.JoinLines(New String() {Tokenizer.TransformText(messageId, ChrW(556), 634), parts(0), parts(1), parts(2), parts(3)}, 785, ChrW(857)), 0)
            If keySum <> Me.ParseHex(parts(4)) Then
                result = False
            End If

            ' Slots are applied from the last to the first. ApplyBitSlot writes into the same
            ' parts array, so the values read below are the rewritten ones; with slotCount zero
            ' the parts stay as split.
            For index = slotCount - 1 To 0 Step -1
                Me.ApplyBitSlot(slots(index), parts)
            Next

            ' modStrings is compared with part 0 only after the slot pass, so the slot order
            ' matters for this test.
            If modStrings = Me.ParseHex(parts(0)) Then
                If Me.ParseHex(parts(4)) = keySum Then
                    ' When the fifth part matched, the chain restarts from the messageId alone;
                    ' otherwise the earlier keySum is carried in as the seed.
                    keySum = Checksum(Tokenizer.TransformText(messageId, ChrW(266), 348), 0)
                End If
                ' Each checksum seeds the next, so parts 0, 1, 2 and then the company form one
                ' chain whose final value must equal part 3.
                partSum = Checksum(Tokenizer.TransformText(parts(0), ChrW(589), 539), keySum)
                runningSum = Checksum(Tokenizer.TransformText(parts(1), ChrW(299), 381), partSum)
                runningSum = Checksum(Tokenizer.TransformText(parts(2), ChrW(585), 543), runningSum)
                companySum = Checksum(Tokenizer.TransformText(company, ChrW(587), 541), runningSum)
                If companySum = Me.ParseHex(parts(3)) Then
                    ' Part 1 is the count of intervals added to 1970-01-01. The date is written
                    ' only when the chain matches, so otherwise the caller's value is left as it
                    ' was.
                    expireDate = DateAdd(SourceCodeRenderer.LookupString(1345249507, 12L, 0), Me.ParseHex(parts(1)), #1/1/1970#)
                End If
                ' licenseType is set from part 2 whenever modStrings matched, even if the company
                ' chain did not.
                licenseType = Me.ParseHex(parts(2))
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
            CodeExtractor.ShowError(ex, message)
        End Try

        Return result
    End Function
#End Region
#Region "Methods"
    ''' <summary>
    ''' Called to parse the response into an array of parts
    ''' </summary>
    ''' <param name="response">Response to split</param>
    ''' <param name="parts">reference to array of parts where response will be entered</param>
    ''' <returns>true if success; False if error</returns>
    Private Function SplitParts( _
    ByVal response As String, _
    ByRef parts() As String) As Boolean

        ' Without the separator, the key is rejected before any splitting.
        If InStr(response, SourceCodeRenderer.LookupString(1345249511, 2L, 0)) = 0 Then
            Return False
        End If
        response = Replace(response, PreviewPresenter.LookupString(1270824359, 6, ChrW(1)), Tokenizer.ReadTableString(20, 8851257, Nothing, 1))
        ' The split limit of 5 leaves any further separators inside the last part, so success
        ' means at least five pieces.
        parts = Split(Tokenizer.TransformText(response, ChrW(220), 138), SourceCodeRenderer.LookupString(1345249508, 15L, 3), 5)
        If UBound(parts) = 4 Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Pairs of part and bit positions. Only the first slotCount entries are read, by ReadRecord.
    ''' </summary>
    Private slots() As BitSlot
    Private slotCount As Integer

    ''' <summary>
    ''' A part index outside 0 to 4 throws here, and the caller's Try block catches it.
    ''' </summary>
    Private Sub ApplyBitSlot(ByVal slot As BitSlot, ByVal parts As String())
        ' Part FirstIndex is tested against bit SecondBit, and part SecondIndex against FirstBit.
        ' Each branch sets or clears the bit to match its tested state, then stores the part again
        ' through FormatHex.
        If (Me.ParseHex(parts(slot.FirstIndex)) And CLng(2 ^ slot.SecondBit)) = 2 ^ slot.SecondBit Then
            parts(slot.FirstIndex) = Me.FormatHex(Me.ParseHex(parts(slot.FirstIndex)) Or CLng(2 ^ slot.SecondBit), ResourceLookup.ႠႠ(Nothing, Nothing, 1348464060, 8))
        Else
            parts(slot.FirstIndex) = FormatHex(Me.ParseHex(parts(slot.FirstIndex)) And Not CLng(2 ^ slot.SecondBit), ResourceLookup.ႠႠ(Nothing, Nothing, 1348464050, 6))
        End If
        If (Me.ParseHex(parts(slot.SecondIndex)) And CLng(2 ^ slot.FirstBit)) = 2 ^ slot.FirstBit Then
            parts(slot.SecondIndex) = FormatHex(Me.ParseHex(parts(slot.SecondIndex)) Or CLng(2 ^ slot.FirstBit), ResourceLookup.ႠႠ(Nothing, Nothing, 1348464050, 6))
        Else
            parts(slot.SecondIndex) = FormatHex(Me.ParseHex(parts(slot.SecondIndex)) And Not CLng(2 ^ slot.FirstBit), ResourceLookup.ႠႠ(Nothing, Nothing, 1348464050, 6))
        End If
    End Sub

    Private Function ParseHex(ByVal value As String) As Long
        ' A trimmed value equal to the looked-up string counts as zero without conversion.
        If value.TrimEnd() = ResourceLookup.ႠႠ(Nothing, Nothing, 1348464054, 2) Then Return 0
        Try
            ' If the prefixed text cannot convert, the exception is swallowed and the function
            ' falls through, returning the Long default of 0.
            Return CLng(CodeTreeForm.ReadCachedText(1, 1926742087, ChrW(173)) & value)
        Catch ex As Exception

        End Try
    End Function

    Private Function Checksum(ByVal text As String, Optional ByVal seed As Long = 0) As Long
        Dim carry As Long
        Dim i As Integer
        Dim k As Integer
        Dim bytes() As Byte
        ' Each character gets two bytes, a low byte and a zero byte. Empty text gives an empty
        ' buffer, so the seed is returned unchanged.
        Dim buffer(Len(text) * 2 - 1) As Byte
        Dim message As String = ResourceLookup.ႠႠ(Nothing, Nothing, 1348464052, 0)
        Dim crc As Long = 0
        Try
            k = 0
            bytes = System.Text.Encoding.Default.GetBytes(text)
            For i = 0 To bytes.Length - 1
                buffer(k) = bytes(i)
                buffer(k + 1) = 0
                k += 2
            Next
            crc = seed
            For i = LBound(buffer) To UBound(buffer)
                For k = 0 To 7
                    ' Compares the top bit of the 16-bit value with bit k of the byte, starting
                    ' from the lowest bit. CLng(True) is -1, so only the zero test below matters.
                    carry = CLng(((crc And 32768) = 32768) Xor ((buffer(i) And CLng(2 ^ k)) = 2 ^ k))
                    ' Masking before doubling keeps the value within 16 bits. Example: seed 0 and
                    ' a byte with bit 0 set gives carry -1 and a result of 4129.
                    crc = (crc And 32767) * 2
                    If carry <> 0 Then
                        crc = crc Xor 4129
                    End If
                Next
            Next
        Catch ex As Exception
            CodeExtractor.ShowError(ex, message)
        End Try
        Return crc
    End Function

    Friend Function FormatHex(ByVal value As Long, Optional ByVal text As String = "") As String

        Dim bytes(4) As Byte
        Dim i As Integer
        Dim hexText As String
        ' The bytes are those of the decimal digits of value, and the returned string is built
        ' from them, so 255 returns "255".
        bytes = System.Text.Encoding.Default.GetBytes(value.ToString())
        hexText = text
        For i = 3 To bytes.Length Step -1
            If Len(Hex(bytes(i))) = 1 Then
                hexText = hexText & Tokenizer.ReadTableString(0, 8851260, Nothing, 4) & LCase(Hex(bytes(i)))
            Else
                hexText &= LCase(Hex(bytes(i)))
            End If
        Next
        Return New String(System.Text.Encoding.Default.GetChars(bytes))
    End Function

    Friend Function IsDisabled( _
    ByVal key As String _
    ) As Boolean

        Return False

    End Function
#End Region

    ''' <summary>
    ''' 1 (the key pair's XOR less 111): text contains pattern; any other value: text is Like the
    ''' pattern (wildcards * ? # and [list]).
    ''' </summary>
    Friend Shared Function MatchesText(Of T0 As Class, T1 As Class)(ByVal text As T0, ByVal pattern As T1, ByVal key1 As Integer, ByVal key2 As Char) As Boolean
        ' Example: key1 0 and key2 "p" (112) gives 112 Xor 0 less 111, which is 1, so the contains
        ' test is used.
        Select Case (key1 Xor AscW(key2)) - 111
            Case 1
                ' Option Compare Text makes both InStr and Like ignore case here.
                Return InStr(CStr(CObj(text)), CStr(CObj(pattern))) > 0
            Case Else
                Return CStr(CObj(text)) Like CStr(CObj(pattern))
        End Select
    End Function

    ''' <summary>
    ''' key1 and key2 are not used. The SortedList indexer returns Nothing for a missing key.
    ''' </summary>
    Friend Shared Function LookupSortedValue(Of T0, T1 As SortedList)(ByVal list As T1, ByVal key As T0, ByVal key1 As Char, ByVal key2 As Char) As Object
        Return list(key)
    End Function

    ''' <summary>
    ''' 0 (the key pair's XOR less 86) stops the combo's drawing while it is filled; 1 draws it again.
    ''' </summary>
    Friend Shared Sub RefreshComboBox(ByVal combo As ComboBox, ByVal key1 As Integer, ByVal key2 As Integer)
        ' Any result other than 0 or 1 does nothing. Each BeginUpdate needs a later EndUpdate call
        ' for the combo to redraw.
        Select Case (key1 Xor key2) - 86
            Case 0
                combo.BeginUpdate()
            Case 1
                combo.EndUpdate()
        End Select
    End Sub

    Friend Shared Sub SetPrinter(ByVal document As S1PrintPreviewControl.S1PrintDocument, ByVal printerName As String, ByVal key1 As Char, ByVal key2 As Char)
        document.Printer = printerName
    End Sub

    Friend Shared Function GetListKeyAt(ByVal list As SortedList, ByVal index As Integer, ByVal key1 As Char, ByVal key2 As Integer) As Object
        ' Index counts in sorted key order and must be from 0 to Count - 1.
        Return list.GetKey(index)
    End Function

    Friend Structure BitSlot
        Friend FirstIndex As Byte
        Friend FirstBit As Byte
        Friend SecondIndex As Byte
        Friend SecondBit As Byte
    End Structure

    Friend NotInheritable Class ScanState
        Friend Items As ArrayList
        Friend IsValid As Boolean
        Friend Source As TextScanner
        Friend Finished As Boolean
    End Class

    Friend NotInheritable Class StateHolder
        Friend Cipher As ResourceLookup
    End Class

    Friend NotInheritable Class Entry
    End Class

    Friend NotInheritable Class SectionKind
    End Class

    Friend NotInheritable Class EntryKind
    End Class

    Friend NotInheritable Class EntryKey
    End Class
End Class
End Namespace
