' Splits a character buffer, from a given start position, into typed entries (whitespace, newline,
' keyword, identifier, number, literal, comment, string literal, bracket, operator, separator,
' text, end of text) for one line of outline printing. CollectOutlineEntries drives a TextScanner
' kept in the shared scan state and stops at the first newline or at the end of the text, so each
' call yields at most one line's entries. Between calls the state keeps the keyword test made
' after the last newline, a bracket flag, and the column and level of the last line that set the
' indent baseline, so later lines are indented relative to it. Dispose releases the scanner held
' in that state. Option Compare Text makes every string comparison here case-insensitive,
' including the Select Case ranges used to classify characters.
Option Compare Text
#Region "Imports directives"
Imports System
Imports System.CodeDom.Compiler
Imports System.Text
Imports System.Collections
Imports EnvDTE
Imports System.Windows.Forms
Imports OutlinesSupport
#End Region

Namespace PrintPreview
#Region " OutlineWriter class "
	''' <summary>
	''' State carries over from one CollectOutlineEntries call to the next, so reusing an instance
	''' for a new text keeps the previous indent baseline and flags.
	''' </summary>
	Friend NotInheritable Class OutlineWriter
		Implements IDisposable

#Region " Member variables "
		''' <summary>
		''' Outline level of the last line that reset the baseline; a deeper level on a following
		''' line removes one indentSize from the emitted indent.
		''' </summary>
		Private indentLevel As Integer 	   'the current indent level
		Private inCaseStatement As Boolean
		''' <summary>
		''' Candidate strings that MatchesKeyword and MatchesNextKeyword test against the start of
		''' text; filled once in the constructor and not changed afterwards.
		''' </summary>
		Private keywords As String()
		''' <summary>
		''' Count of leading characters on the last line that reset the baseline; later lines emit
		''' only the columns beyond it.
		''' </summary>
		Private lastColumn As Integer
		''' <summary>
		''' Set by the first Dispose call so that later calls do nothing.
		''' </summary>
		Private disposedValue As Boolean
#End Region

		''' <summary>
		''' IsValid starts False, so the first scanned line always becomes the indent baseline, and
		''' Finished starts False so no bracket is open.
		''' </summary>
		Public Sub New()
			MyBase.New()
			state.Items = New ArrayList
			indentLevel = 0
			inCaseStatement = False
			state.IsValid = False
			state.Finished = False
			lastColumn = 0
			indentLevel = 0
			' Each element comes from a lookup call made here in the constructor, so the keyword
			' list is fixed for the life of the instance.
			keywords = New String() { _
				ResourceLookup.GetString(Nothing, Nothing, 1348463360, 4), _
				Tokenizer.ReadTableString(26, 8851120, Nothing, 3), _
				TokenParser.DecodeCachedString(3, 667825108, Nothing), _
				ResourceLookup.GetString(Nothing, Nothing, 1348464025, 4), _
				SourceCodeRenderer.LookupString(1345250474, 10L, 3), _
				ResourceLookup.GetString(Nothing, Nothing, 1348462555, 8), _
				Tokenizer.ReadTableString(24, 8848632, Nothing, 3), _
				CodeTreeForm.ReadCachedText(5, 1926745099, "ù"c), _
				StringDecryptor.LookupString(5, GetType(CodeExtractor.ReportPart), 272579989), _
				OutlinePrinter.DecodeString(2, Nothing, 2027931013), _
				TokenParser.DecodeCachedString(5, 667826459, Nothing), _
				PreviewPresenter.LookupString(1270818240, 5, "÷"c), _
				SourceCodeRenderer.LookupString(1345250468, 11L, 8), _
				ResourceLookup.GetString(Nothing, Nothing, 1348462555, 3), _
				Tokenizer.ReadTableString(1, 8848585, Nothing, 8), _
				CodeTreeForm.ReadCachedText(2, 1926745098, "ê"c), _
				StringDecryptor.LookupString(0, GetType(CodeExtractor.ReportSection), 272580005), _
				OutlinePrinter.DecodeString(6, Nothing, 2027931015), _
				TokenParser.DecodeCachedString(8, 667826448, Nothing), _
				PreviewPresenter.LookupString(1270818267, 0, "ð"c), _
				SourceCodeRenderer.LookupString(1345250486, 8L, 0), _
				ResourceLookup.GetString(Nothing, Nothing, 1348462534, 0), _
				Tokenizer.ReadTableString(25, 8848599, Nothing, 1), _
				CodeTreeForm.ReadCachedText(3, 1926745090, "|"c), _
				StringDecryptor.LookupString(6, GetType(PrintPreviewRenderer), 272580030), _
				OutlinePrinter.DecodeString(7, Nothing, 2027931035), _
				TokenParser.DecodeCachedString(0, 667826453, Nothing), _
				PreviewPresenter.LookupString(1270818268, 2, "m"c), _
				SourceCodeRenderer.LookupString(1345250489, 3L, 6), _
				ResourceLookup.GetString(Nothing, Nothing, 1348462532, 8), _
				Tokenizer.ReadTableString(2, 8848607, Nothing, 2), _
				CodeTreeForm.ReadCachedText(0, 1926745596, ChrW(&H11)), _
				StringDecryptor.LookupString(0, GetType(StyleRegistry.StyleTable), 272579660), _
				OutlinePrinter.DecodeString(5, Nothing, 2027931027), _
				TokenParser.DecodeCachedString(2, 667827948, Nothing), _
				PreviewPresenter.LookupString(1270818257, 5, "h"c), _
				SourceCodeRenderer.LookupString(1345250500, 7L, 5), _
				CodeTreeForm.ReadCachedText(3, 1926742158, ChrW(&H18)), _
				Tokenizer.ReadTableString(31, 8848430, Nothing, 8), _
				CodeTreeForm.ReadCachedText(3, 1926745589, "Ô"c), _
				StringDecryptor.LookupString(4, GetType(CodeExtractor.CodeItemKind), 272579678), _
				OutlinePrinter.DecodeString(4, Nothing, 2027931050), _
				TokenParser.DecodeCachedString(0, 667827904, Nothing), _
				PreviewPresenter.LookupString(1270818286, 4, "C"c), _
				SourceCodeRenderer.LookupString(1345250530, 4L, 0), _
				ResourceLookup.GetString(Nothing, Nothing, 1348462359, 0), _
				Tokenizer.ReadTableString(9, 8848434, Nothing, 7), _
				CodeTreeForm.ReadCachedText(5, 1926745583, ChrW(&H9B)), _
				StringDecryptor.LookupString(4, GetType(CharBuffer), 272579670), _
				OutlinePrinter.DecodeString(1, Nothing, 2027930703), _
				TokenParser.DecodeCachedString(8, 667827930, Nothing), _
				PreviewPresenter.LookupString(1270818279, 5, "ø"c), _
				SourceCodeRenderer.LookupString(1345250531, 14L, 8), _
				ResourceLookup.GetString(Nothing, Nothing, 1348462362, 1), _
				Tokenizer.ReadTableString(24, 8848437, Nothing, 8), _
				CodeTreeForm.ReadCachedText(4, 1926745560, "b"c), _
				StringDecryptor.LookupString(7, GetType(My.MyComputer), 272579677)}

		End Sub	'New

		''' <summary>
		''' Shared by all methods: Source is the active scanner, IsValid the result of the keyword
		''' test after the last newline, and Finished the bracket flag stamped on every entry.
		''' </summary>
		Private state As New ConfigReader.ScanState

#Region " Outline methods "
		''' <summary>
		''' Returns True only when the item exists, is collapsed and the command router reports no
		''' cancellation; a Nothing item gives False without touching the router.
		''' </summary>
		Friend Function IsPrintable(ByVal outlineItem As OutlinesSupport.Outline) As Boolean
			Dim result As Boolean = False
			If outlineItem Is Nothing Then
				Return result
			Else
				' And evaluates both operands, so IsCancelled is read even when the item is not
				' collapsed; either condition failing leaves the result False.
				If outlineItem.IsCollapsed And Not CodeExtractor.ConnectContext.CommandRouter.IsCancelled Then
					result = True
				End If
				Return result
			End If
		End Function

#End Region

#Region " Keyword methods "
		''' <summary>
		''' Tests arbitrary text through a scanner of its own, leaving the shared scanner and its
		''' position untouched.
		''' </summary>
		Friend Function MatchesKeyword(ByVal text As String) As Boolean
			Return (New TextScanner(text)).MatchAny(keywords)
		End Function

		''' <summary>
		''' Tests the shared scanner at its current position, so state.Source must already have been
		''' created by CollectOutlineEntries; it is called right after a newline is consumed, so it
		''' tests the start of the following line.
		''' </summary>
		Friend Function MatchesNextKeyword() As Boolean
			Dim result As Boolean = state.Source.MatchAny(keywords)
			Return result
		End Function 'MatchesNextKeyword

#End Region

#Region " Print methods "
		''' <summary>
		''' Appends the entries of one line to entries, beginning at position in chars; printable
		''' and the current Finished value are stamped on each entry, while level and indentSize
		''' only affect the leading indent.
		''' </summary>
		Friend Sub CollectOutlineEntries(ByRef chars() As Char, ByRef position As Integer, ByRef entries As ArrayList, ByVal printable As Boolean, ByVal elementKind As _
		vsCMElement, ByVal ignoreLeadingSpaces As Boolean, ByVal outlineItem As OutlinesSupport.Outline, ByVal level As Integer, ByVal indentSize As Integer)

			' Label handed to ShowError if scanning throws; several branches overwrite it, so the
			' report reflects the last branch entered.
			Dim context As String = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
			Try
				' The logger is initialised on every call, before any character is read.
				CodeExtractor.Logger.Initialize(StringDecryptor.LookupString(7, GetType(StyleRegistry.StyleTable), 272578878), TokenParser.DecodeCachedString(0, 667825436, Nothing), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))

				Dim token As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
				Dim column As Integer = 0
				Dim spaces As Integer
				Dim index As Integer
				Dim combined As String
				Dim previous As CodeExtractor.CodeElement2
				Dim last As CodeExtractor.CodeElement2
				Dim sb As StringBuilder

				' A new scanner replaces the one from the previous call, so all reading below
				' starts at position.
				state.Source = New TextScanner(chars, position)
				column = 0

				' Counts the leading run of characters accepted by the single case into column,
				' consuming them; the first other character ends the run unread.
				Do
					token = state.Source.Peek()
					Select Case token
						Case OutlinePrinter.DecodeString(7, Nothing, 2027932063)
							token = state.Source.Read()
							column = column + 1
						Case Else
							Exit Do
					End Select
				Loop

				' IsValid true means the keyword test after the previous newline succeeded, so
				' this line is indented relative to the baseline. Example: lastColumn 4, column
				' 12, level 2 above indentLevel 1, indentSize 4 gives 12 - 4 - 4 = 4 spaces; with
				' level not deeper it gives 8; zero or less emits nothing.
				If state.IsValid Then
					spaces = column - lastColumn
					If level > indentLevel Then spaces = spaces - indentSize
					If spaces > 0 Then entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Whitespace, New String(" "c, spaces), printable, state.Finished))
				Else
					' This line becomes the baseline; column and level are recorded even when
					' ignoreLeadingSpaces suppresses the whitespace entry.
					lastColumn = column
					indentLevel = level
					If Not ignoreLeadingSpaces Then
						If column > 0 Then entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Whitespace, New String(" "c, column), printable, state.Finished))
					End If
				End If

				' Each pass peeks one character, lets the matching branch consume a whole token
				' and append one or more entries; only the end-of-text and newline branches leave
				' the loop.
				Do
					token = state.Source.Peek()
					' The end-of-text character is a hidden string: the scanner's own end also takes that branch.
					If state.Source.AtEnd Then token = ResourceLookup.GetString(Nothing, Nothing, 1348463453, 3)
					Select Case token
						Case ResourceLookup.GetString(Nothing, Nothing, 1348463453, 3)
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.EndOfText, ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2), printable, state.Finished))
							Exit Do

						Case OutlinePrinter.DecodeString(5, Nothing, 2027932069)
							token = state.Source.Read()
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.NewLine, ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6), printable, state.Finished))
							' Stores the keyword test for the next line, which decides at the next
							' call whether that line is indented relative to the baseline or
							' resets it.
							state.IsValid = MatchesNextKeyword()
							Exit Do

						' The first character plus every following character accepted by the inner
						' case are merged into a single Whitespace entry.
						Case OutlinePrinter.DecodeString(8, Nothing, 2027932048)
							sb = New StringBuilder
							token = state.Source.Read()
							sb.Append(token)
							Do
								token = state.Source.Peek()
								Select Case token
									Case OutlinePrinter.DecodeString(6, Nothing, 2027932062)
										token = state.Source.Read()
										sb.Append(token)
									Case Else
										Exit Do
								End Select
							Loop
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Whitespace, sb.ToString(), printable, state.Finished))

						' Word-start branch: the ranges and the single character decide which
						' characters open a comment or a word, compared case-insensitively under
						' Option Compare Text.
						Case StringDecryptor.LookupString(8, GetType(OutlineWriter), 272579009) To PreviewPresenter.LookupString(1270824388, 0, ChrW(7)), _
							OutlinePrinter.DecodeString(7, Nothing, 2027930068) To SourceCodeRenderer.LookupString(1345249515, 12L, 0), _
							ResourceLookup.GetString(Nothing, Nothing, 1348462695, 1)
							sb = New StringBuilder
							token = state.Source.Read()
							sb.Append(token)
							' When the text after the first character passes this test, the rest
							' of the line becomes one Comment entry; otherwise the characters form
							' a word that is classified below.
							If state.Source.StartsWithNext(ResourceLookup.GetString(Nothing, Nothing, 1348463360, 1)) Then
								context = OutlinePrinter.DecodeString(2, Nothing, 2027930690)
								Do
									token = state.Source.Peek()
									Select Case token
										Case OutlinePrinter.DecodeString(0, Nothing, 2027932064)
											Exit Do
										' Stopping on the end-of-text string as well keeps the
										' comment from reading past the end of the buffer.
										Case ResourceLookup.GetString(Nothing, Nothing, 1348463453, 3)
											Exit Do
										Case Else
											token = state.Source.Read()
											sb.Append(token)
									End Select
								Loop
								entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, sb.ToString(), printable, state.Finished))
							Else
								context = SourceCodeRenderer.LookupString(1345250555, 5L, 8)
								' Collects every following character that falls in one of the
								' listed ranges or single characters into the word.
								Do
									token = state.Source.Peek()
									Select Case token
										Case StringDecryptor.LookupString(4, GetType(Bootstrapper.LoaderState), 272579021) To PreviewPresenter.LookupString(1270824384, 4, ChrW(&H14)), _
											OutlinePrinter.DecodeString(4, Nothing, 2027930071) To SourceCodeRenderer.LookupString(1345249515, 0L, 0), _
											Tokenizer.ReadTableString(30, 8851257, Nothing, 1) To TokenParser.DecodeCachedString(1, 667824233, Nothing), _
											ResourceLookup.GetString(Nothing, Nothing, 1348462688, 6), _
											SourceCodeRenderer.LookupString(1345249519, 5L, 0)
											token = state.Source.Read()
											sb.Append(token)
										Case Else
											Exit Do
									End Select
								Loop
								' Merging applies only when the line already holds two or three
								' entries (index 1 or 2). Example: entries [word "End", space " "]
								' give index 1, combined "End " plus the new word; if TryReadEntry
								' accepts the combined text, both entries are removed and one
								' Keyword entry replaces all three pieces.
								index = entries.Count - 1
								combined = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
								If index > 0 And index <= 2 Then
									combined = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
									previous = CType(entries(index - 1), CodeExtractor.CodeElement2)
									last = CType(entries(index), CodeExtractor.CodeElement2)
									combined = previous.GetText() & last.GetText() & sb.ToString()
									' The combined text is tried before the word alone, so a
									' multi-part match takes priority over a single-word keyword.
									If CodeExtractor.Buffer.TryReadEntry(combined, TokenParser.KeyBeta.None) Then
										' Removes the two preceding entries whatever their kind,
										' leaving the merged Keyword as the last entry.
										entries.RemoveRange(index - 1, 2)
										entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, combined, printable, state.Finished))
									ElseIf CodeExtractor.Buffer.TryReadEntry(sb.ToString(), TokenParser.KeyBeta.None) Then
										entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, sb.ToString(), printable, state.Finished))
									Else
										entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Identifier, sb.ToString(), printable, state.Finished))
									End If
								Else
									If CodeExtractor.Buffer.TryReadEntry(sb.ToString(), TokenParser.KeyBeta.None) Then
										entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Keyword, sb.ToString(), printable, state.Finished))
									Else
										entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Identifier, sb.ToString(), printable, state.Finished))
									End If
								End If
							End If

						' The peeked character is appended before Read consumes it, and Finished
						' is set first, so this Bracket entry and every later one carry True until
						' a closing match clears it.
						Case StringDecryptor.LookupString(6, GetType(My.MyComputer), 272577372)
							sb = New StringBuilder
							sb.Append(token)
							token = state.Source.Read()
							state.Finished = True
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Bracket, sb.ToString(), printable, state.Finished))

						' This character counts as a Bracket only while Finished is set; the flag
						' is cleared before the entry is built, so the entry carries False.
						' Otherwise the same character is an Operator.
						Case SourceCodeRenderer.LookupString(1345251730, 0L, 2)
							sb = New StringBuilder
							token = state.Source.Read()
							sb.Append(token)
							If state.Finished Then
								state.Finished = False
								entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Bracket, sb.ToString(), printable, state.Finished))
							Else
								entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, sb.ToString(), printable, state.Finished))
							End If

						' Number run: the first character opens it and following characters in the
						' inner range, or the one extra character, extend it.
						Case Tokenizer.ReadTableString(9, 8851257, Nothing, 1) To TokenParser.DecodeCachedString(1, 667824233, Nothing)
							sb = New StringBuilder
							token = state.Source.Read()
							sb.Append(token)
							Do
								token = state.Source.Peek()
								Select Case token
									Case Tokenizer.ReadTableString(15, 8851262, Nothing, 6) To TokenParser.DecodeCachedString(5, 667824237, Nothing), _
										CodeTreeForm.ReadCachedText(6, 1926742155, "<"c)
										token = state.Source.Read()
										sb.Append(token)
									Case Else
										Exit Do
								End Select
							Loop
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Number, sb.ToString(), printable, state.Finished))

						' When the second character passes the test, a prefixed number is read:
						' characters in the first set continue it, and one character from the last
						' range is read, included and ends it.
						Case TokenParser.DecodeCachedString(0, 667826157, Nothing)
							context = SourceCodeRenderer.LookupString(1345250336, 9L, 6)
							sb = New StringBuilder
							token = state.Source.Read()
							sb.Append(token)
							token = state.Source.Peek()
							If token = ResourceLookup.GetString(Nothing, Nothing, 1348463271, 0) Then
								token = state.Source.Read()
								sb.Append(token)
								Do
									token = state.Source.Peek()
									Select Case token
										Case StringDecryptor.LookupString(4, GetType(ExportForm), 272579021) To TokenParser.DecodeCachedString(7, 667826829, Nothing), _
											OutlinePrinter.DecodeString(2, Nothing, 2027930065) To ResourceLookup.GetString(Nothing, Nothing, 1348462826, 5), _
											TokenParser.DecodeCachedString(6, 667826155, Nothing)
											token = state.Source.Read()
											sb.Append(token)
										Case Tokenizer.ReadTableString(9, 8851260, Nothing, 4) To TokenParser.DecodeCachedString(8, 667824224, Nothing)
											token = state.Source.Read()
											sb.Append(token)
											Exit Do
										Case Else
											Exit Do
									End Select
								Loop
							End If
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Number, sb.ToString(), printable, state.Finished))

						' Becomes a two-extra-character Literal only for a printable outline item
						' whose following text passes the test; otherwise the single character is
						' a Number entry.
						Case CodeTreeForm.ReadCachedText(5, 1926742152, "º"c)
							sb = New StringBuilder
							token = state.Source.Read()
							sb.Append(token)
							If IsPrintable(outlineItem) And state.Source.StartsWithNext(StringDecryptor.LookupString(7, GetType(TokenParser.ParseState), 272578952)) Then
								token = state.Source.Read()
								sb.Append(token)
								token = state.Source.Read()
								sb.Append(token)
								entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Literal, sb.ToString(), printable, state.Finished))
							Else
								entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Number, sb.ToString(), printable, state.Finished))
							End If

						' Reads to the end of the line as one Comment, leaving the stop character
						' unread so the newline or end-of-text branch handles it on the next pass.
						Case OutlinePrinter.DecodeString(3, Nothing, 2027932109)
							sb = New StringBuilder
							token = state.Source.Read()
							sb.Append(token)
							Do
								token = state.Source.Peek()
								Select Case token
									Case OutlinePrinter.DecodeString(7, Nothing, 2027932071)
										Exit Do
									Case ResourceLookup.GetString(Nothing, Nothing, 1348463448, 6)
										Exit Do
									Case Else
										token = state.Source.Read()
										sb.Append(token)
								End Select
							Loop
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, sb.ToString(), printable, state.Finished))

						' The character is always emitted as an Operator; a Comment entry follows
						' separately only when the test below succeeds.
						Case ResourceLookup.GetString(Nothing, Nothing, 1348463111, 8)
							sb = New StringBuilder
							token = state.Source.Read()
							sb.Append(token)
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Operator, sb.ToString(), printable, state.Finished))
							token = state.Source.Peek()
							' The character peeked just above is read and begins the comment text
							' only when it and the text after it pass this test.
							If state.Source.StartsWithNext(token & ResourceLookup.GetString(Nothing, Nothing, 1348463362, 3)) Then
								token = state.Source.Read()
								sb = New StringBuilder
								sb.Append(token)
								Do
									token = CStr(state.Source.Peek())
									Select Case token
										Case OutlinePrinter.DecodeString(3, Nothing, 2027932067)
											Exit Do
										Case ResourceLookup.GetString(Nothing, Nothing, 1348463452, 2)
											Exit Do
										Case Else
											token = CStr(state.Source.Read())
											sb.Append(token)
									End Select
								Loop
								entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Comment, sb.ToString(), printable, state.Finished))
							End If

						' The closing character is read and included, while a line-ending stop
						' character is left unread, so an unterminated literal ends at the end of
						' the line.
						Case PreviewPresenter.LookupString(1270822132, 7, "\"c)
							sb = New StringBuilder
							token = CStr(state.Source.Read())
							sb.Append(token)
							Do
								token = CStr(state.Source.Peek())
								Select Case token
									Case PreviewPresenter.LookupString(1270822133, 6, ChrW(&HF))
										token = CStr(state.Source.Read())
										sb.Append(token)
										Exit Do
									Case OutlinePrinter.DecodeString(3, Nothing, 2027932067)
										Exit Do
									Case ResourceLookup.GetString(Nothing, Nothing, 1348463454, 0)
										Exit Do
									Case Else
										token = CStr(state.Source.Read())
										sb.Append(token)
								End Select
							Loop
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.StringLiteral, sb.ToString(), printable, state.Finished))

						' The first character becomes a Separator entry, and the run after it
						' becomes a Text entry; when no accepted character follows, that Text
						' entry holds an empty string.
						Case SourceCodeRenderer.LookupString(1345252001, 7L, 0)
							sb = New StringBuilder
							token = CStr(state.Source.Read())
							sb.Append(token)
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Separator, sb.ToString(), printable, state.Finished))
							sb = New StringBuilder
							Do
								token = CStr(state.Source.Peek())
								Select Case token
									Case StringDecryptor.LookupString(6, GetType(TokenParser.ActionKind), 272579023) To PreviewPresenter.LookupString(1270824388, 0, "{"c), _
										OutlinePrinter.DecodeString(2, Nothing, 2027930065) To SourceCodeRenderer.LookupString(1345249515, 2L, 0), _
										Tokenizer.ReadTableString(17, 8851258, Nothing, 2) To TokenParser.DecodeCachedString(5, 667824237, Nothing)
										token = CStr(state.Source.Read())
										sb.Append(token)
									Case ResourceLookup.GetString(Nothing, Nothing, 1348462695, 1), _
										SourceCodeRenderer.LookupString(1345249519, 7L, 0)
										token = CStr(state.Source.Read())
										sb.Append(token)
									Case Else
										Exit Do
								End Select
							Loop
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Text, sb.ToString(), printable, state.Finished))

						' Any character no other case accepts becomes a one-character Text entry,
						' so every pass consumes at least one character here.
						Case Else
							sb = New StringBuilder
							token = CStr(state.Source.Read())
							sb.Append(token)
							entries.Add(New CodeExtractor.CodeElement2(CodeExtractor.CodeItemKind.Text, sb.ToString(), printable, state.Finished))
					End Select
				Loop
				' Called only after a normal exit from the loop; an exception skips it.
				entries.TrimToSize()
			Catch ex As Exception
				' The exception is reported with the current context label and not rethrown;
				' entries keep whatever was appended before the failure.
				CodeExtractor.ShowError(ex, context)
			End Try
		End Sub

#End Region


#Region " Dispose methods "
		''' <summary>
		''' The scanner is disposed and cleared only when disposing is True; disposedValue is set
		''' either way, so a later call does nothing.
		''' </summary>
		Protected Overloads Sub Dispose(ByVal disposing As Boolean)
			If Not (disposedValue) Then
				If disposing Then
					If Not (state.Source Is Nothing) Then
						state.Source.Dispose()
						state.Source = Nothing
					End If
				End If
			End If
			disposedValue = True
		End Sub	'Dispose

		''' <summary>
		''' Runs the managed cleanup and tells the garbage collector that finalization is not needed
		''' for this instance.
		''' </summary>
		Friend Overloads Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub	'Dispose

#End Region

		''' <summary>
		''' Formats with String.Format using two arguments; format is converted with CStr, so it
		''' must hold a value convertible to String.
		''' </summary>
		Friend Shared Function FormatText(Of T0 As Class, T1, T2)(ByVal format As T0, ByVal arg0 As T1, ByVal arg1 As T2, ByVal key1 As Char, ByVal key2 As Integer) As String
			Return String.Format(CStr(CObj(format)), CObj(arg0), CObj(arg1))
		End Function

		''' <summary>
		''' Returns the node's Value, which for element and document nodes in System.Xml is Nothing.
		''' </summary>
		Friend Shared Function GetAttributeValue(Of T0 As System.Xml.XmlNode)(ByVal node As T0, ByVal key1 As Char, ByVal key2 As Char) As String
			Return node.Value
		End Function

		''' <summary>
		''' Auto layout lets the runtime arrange the two fields in memory as it chooses.
		''' </summary>
		<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Auto)> _
		Structure WriterState
			Friend Entries As Collections.ArrayList
			Friend IsEnabled As Boolean
		End Structure
	End Class	'OutlineWriter
#End Region

End Namespace
