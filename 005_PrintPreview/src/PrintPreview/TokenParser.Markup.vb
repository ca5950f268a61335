Imports EnvDTE
Imports EnvDTE80
Imports VSLangProj
Imports System.Windows.Forms
Imports C1.C1Report
Imports C1.Win.C1Report

Namespace PrintPreview
	Partial Friend NotInheritable Class TokenParser
		Implements IDisposable

		' Stands for a hidden string: the text is made from the numbers that name it.
		Friend Shared Function DecodeCachedString(ByVal key As Integer, ByVal id As Integer, ByVal text As Object) As String
			Return "s" & (id Xor key)
		End Function

		''' <summary>
		''' Reads an element name. Its end hands over to the attributes.
		''' </summary>
		Private Function ReadTag() As Boolean
			Dim c As Char
			Dim done As Boolean = ReadSpacedText()
			_context.Builder = New System.Text.StringBuilder()
			Do While Not done
				c = _context.Options.Peek()
				If IsXmlNameSymbol(c) Then
					_context.Builder.Append(_context.Options.Read())
				ElseIf c = ControlChars.Cr Then
					_context.Options.Read()
					EmitCharBuffer(ActionKind.TagName, _context.Builder)
					_state = ParseState.Attribute
					done = True
				ElseIf c = ControlChars.NullChar Then
					EmitBuffer(ActionKind.TagName, _context.Builder)
					done = True
				Else
					EmitToken(ActionKind.TagName, _context.Builder.ToString())
					_state = ParseState.Attribute
					Exit Do
				End If
			Loop
			Return done
		End Function

		''' <summary>
		''' Reads the attribute names of a tag up to its closing "&gt;". An "=" or a quote hands over
		''' to the value; any other character is an error, and the rest is read as text.
		''' </summary>
		Private Function ReadAttribute() As Boolean
			Dim c As Char
			Dim done As Boolean = ReadSpacedText()
			_context.Builder = New System.Text.StringBuilder()
			Do While Not done
				c = _context.Options.Peek()
				If IsXmlNameSymbol(c) Then
					_context.Builder.Append(_context.Options.Read())
				Else
					If _context.Builder.Length > 0 Then
						EmitToken(ActionKind.Attribute, _context.Builder.ToString())
						_context.Builder = New System.Text.StringBuilder()
					End If
					Select Case c
						Case ControlChars.Cr
							_context.Options.Read()
							EmitCharBuffer(ActionKind.Attribute, _context.Builder)
							done = True
						Case ControlChars.NullChar
							EmitBuffer(ActionKind.Attribute, _context.Builder)
							done = True
						Case " "c
							done = ReadSpacedText()
							_context.Builder = New System.Text.StringBuilder()
						Case "="c
							EmitToken(ActionKind.Operator, CStr(_context.Options.Read()))
							_state = ParseState.AttributeValue
							Exit Do
						Case """"c, "'"c
							_state = ParseState.AttributeValue
							Exit Do
						Case "/"c, "?"c, "%"c
							EmitToken(ActionKind.Delimiter, CStr(_context.Options.Read()))
						Case ">"c
							EmitToken(ActionKind.Delimiter, CStr(_context.Options.Read()))
							_state = ParseState.Content
							Exit Do
						Case Else
							_hasError = True
							EmitToken(ActionKind.Error, CStr(_context.Options.Read()))
							_state = ParseState.Failed
							Exit Do
					End Select
				End If
			Loop
			Return done
		End Function

		''' <summary>
		''' Reads a declaration up to its closing "&gt;", one token a line, with its opener first when
		''' the scanner stands on it.
		''' </summary>
		Private Function ReadDeclaration(ByVal inline As Boolean) As Boolean
			Dim c As Char
			Dim done As Boolean = False
			Dim opener As String = ResourceLookup.GetString(Nothing, Nothing, 1348461921, 2)
			If _context.Options.StartsWithNext(opener) Then
				EmitToken(ActionKind.Delimiter, opener)
				_context.Options.Advance(opener.Length)
			End If
			_context.Builder = New System.Text.StringBuilder()
			Do While Not done
				c = _context.Options.Peek()
				Select Case c
					Case ControlChars.Cr
						_context.Options.Read()
						EmitCharBuffer(ActionKind.Declaration, _context.Builder)
						done = True
					Case ControlChars.NullChar
						EmitBuffer(ActionKind.Declaration, _context.Builder)
						done = True
					Case ">"c
						EmitToken(ActionKind.Declaration, _context.Builder.ToString())
						EmitToken(ActionKind.Delimiter, CStr(_context.Options.Read()))
						_state = ParseState.Content
						Exit Do
					Case Else
						_context.Builder.Append(_context.Options.Read())
				End Select
			Loop
			Return done
		End Function

		''' <summary>
		''' Reads a comment up to its closing "--&gt;"; a new comment first gives its opener as a
		''' delimiter. A line end leaves the state in Comment, so the next line goes on with it.
		''' </summary>
		Private Function ReadComment(ByVal continuing As Boolean) As Boolean
			Dim done As Boolean = False
			Dim opener As String = PreviewPresenter.LookupString(1270824915, 2, "'"c)
			If Not continuing Then
				EmitToken(ActionKind.Delimiter, opener)
				_context.Options.Advance(opener.Length)
			End If
			_context.Builder = New System.Text.StringBuilder()
			Do While Not done
				If _context.Options.StartsWithNext("-->") Then
					EmitToken(ActionKind.Comment, _context.Builder.ToString())
					EmitToken(ActionKind.Delimiter, "-->")
					_context.Options.Advance(3)
					_state = ParseState.Content
					Exit Do
				End If
				Select Case _context.Options.Peek()
					Case ControlChars.Cr
						_context.Options.Read()
						EmitCharBuffer(ActionKind.Comment, _context.Builder)
						done = True
					Case ControlChars.NullChar
						EmitBuffer(ActionKind.Comment, _context.Builder)
						done = True
					Case Else
						_context.Builder.Append(_context.Options.Read())
				End Select
			Loop
			Return done
		End Function

		Friend Shared Function GetColorMode(Of T0 As S1PrintPreviewControl.clsFonts)(ByVal fonts As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Boolean
			Return fonts.ColorMode
		End Function

		Friend Shared Sub SetUseEditorFonts(Of T0 As S1PrintPreviewControl.clsFonts)(ByVal fonts As T0, ByVal value As Boolean, ByVal key1 As Integer, ByVal key2 As Integer)
			fonts.UseEditorFonts = value
		End Sub

		Friend Shared Function GetSelectedIndex(Of T0 As ListControl)(ByVal control As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
			Return control.SelectedIndex
		End Function

		Friend Shared Sub ClearDictionary(Of T0 As DictionaryBase)(ByVal dictionary As T0, ByVal key1 As Char, ByVal key2 As Char)
			dictionary.Clear()
		End Sub

		Friend Shared Sub SetLineNumberStyle(ByVal source As S1PrintPreviewControl.S1RenderSourceCode, ByVal style As C1.C1Preview.Style, ByVal key1 As Char, ByVal key2 As Integer)
			source.LineNumberStyle = style
		End Sub

		Friend Shared Function ParseDecimal(Of T0 As IFormatProvider, T1 As Class)(ByVal text As T1, ByVal styles As Globalization.NumberStyles, ByVal provider As T0, ByVal key1 As Char, ByVal key2 As Char) As Decimal
			Return Decimal.Parse(CStr(CObj(text)), styles, provider)
		End Function

		''' <summary>
		''' Sets the value under the key, adding the key when the list lacks it.
		''' </summary>
		Friend Shared Sub FillSortedList(ByVal list As SortedList, ByVal key As Object, ByVal value As Object, ByVal key1 As Integer, ByVal key2 As Char)
			list(key) = value
		End Sub

	End Class
End Namespace
