' Partial class holding the disposal logic and a set of shared one-call wrappers that forward to
' framework and C1 preview APIs. Every wrapper takes a trailing pair of key arguments; only
' PadText reads them, and the others ignore them. Dispose drives ReleaseResources, which empties
' the shared _state fields and this instance's writer and render fields. Option Compare Text makes
' any string comparison in this file case-insensitive.
Option Compare Text

Namespace PrintPreview
Partial Friend NotInheritable Class ProjectItemPrinter
	Implements IDisposable
	
	''' <summary>
	''' Runs its release block at most once. With disposing True, it disposes owned objects and sets
	''' each field to Nothing. The render areas and body area are only dereferenced, not disposed.
	''' With disposing False, nothing is released.
	''' </summary>
	Protected Sub ReleaseResources(ByVal disposing As Boolean)
		If Not _disposed Then
			If disposing Then
				If Not (_state.PreviewDocument Is Nothing) Then
					' The preview document is released through SplashForm.DisposeComponent rather
					' than by calling Dispose on it directly.
					SplashForm.DisposeComponent(_state.PreviewDocument, 172, 133)
					_state.PreviewDocument = Nothing
				End If
				If Not _mainRenderArea Is Nothing Then
					_mainRenderArea = Nothing
				End If
				If Not (_state.BodyArea Is Nothing) Then
					_state.BodyArea = Nothing
				End If
				' GetSessionState is called again for each use. Its result is handed to
				' DisposeComponent twice, with different argument pairs, and no field is cleared
				' afterwards.
				If Not GetSessionState() Is Nothing Then
					SplashForm.DisposeComponent(GetSessionState(), 523, 546)
					SplashForm.DisposeComponent(GetSessionState(), 984, 1009)
				End If
				If Not _state.Owner Is Nothing Then
					_state.Owner.Dispose()
					_state.Owner = Nothing
				End If
				If Not _state.Cache Is Nothing Then
					_state.Cache.Dispose()
					_state.Cache = Nothing
				End If
				If Not _fallbackWriter Is Nothing Then
					_fallbackWriter.Dispose()
					_fallbackWriter = Nothing
				End If
				If Not _codeWriter Is Nothing Then
					_codeWriter.Dispose()
					_codeWriter = Nothing
				End If
				If Not _displayStyle Is Nothing Then
					_displayStyle.Dispose()
					_displayStyle = Nothing
				End If
				If Not _state.Lines Is Nothing Then
					_state.Lines.Dispose()
					_state.Lines = Nothing
				End If
				If Not _renderArea Is Nothing Then
					_renderArea = Nothing
				End If
				If Not _renderSource Is Nothing Then
					_renderSource.Dispose()
					_renderSource = Nothing
				End If
			End If
		End If
		' Set outside both checks, so a call with disposing False also marks the instance
		' disposed, and any later call skips the release block.
		_disposed = True
	End Sub
	
	''' <summary>
	''' Releases the managed resources first, then passes this instance to
	''' TraceLogger.DisposeObject.
	''' </summary>
	Friend Sub Dispose() Implements IDisposable.Dispose
		ReleaseResources(True)
		TraceLogger.DisposeObject(Of Object)(Me, 811, ChrW(788))
	End Sub
	
	''' <summary>
	''' The value argument is ignored; the method only calls MarkCancelled.
	''' </summary>
	Private Sub ResetPreview(ByVal value As Boolean)
		MarkCancelled()
	End Sub
	
	''' <summary>
	''' Runs Bootstrapper.Initialize once, before the first use of any member of this class.
	''' </summary>
	Shared Sub New()
		Bootstrapper.Initialize()
	End Sub
	
	''' <summary>
	''' The key must actually be a String, or DirectCast throws InvalidCastException. It is used as
	''' the settings property name.
	''' </summary>
	Friend Shared Function GetSettingValue(Of T0 As Class, T1 As System.Configuration.ApplicationSettingsBase)(ByVal settings As T1, ByVal key As T0, ByVal keyA As Short, ByVal keyB As Integer) As Object
		Return DirectCast(settings, System.Configuration.ApplicationSettingsBase).Item(DirectCast(CObj(key), String))
	End Function
	
	Friend Shared Function PadText(ByVal count As Integer, ByVal keyA As Char, ByVal keyB As Short) As String
		' The XOR of the two keys selects the result: 4 gives the number as text (12 gives "12"),
		' 5 gives that many spaces, where a negative count throws ArgumentException.
		Select Case (AscW(keyA) Xor keyB) - 4
			Case 0
				Return CStr(count)
			Case 1
				Return Space(count)
		End Select
		' Any other XOR result lands here. For example, keyA = ChrW(1) and keyB = 7 give 1 Xor 7 =
		' 6, and 6 - 4 = 2 matches no case, so the result is Nothing.
		Return Nothing
	End Function
	
	Friend Shared Function AppendRenderText(Of T0 As C1.C1Preview.Style, T1 As Class, T2 As S1PrintPreviewControl.S1RenderSourceCode)(ByVal source As T2, ByVal text As T1, ByVal style As T0, ByVal keyA As Integer, ByVal keyB As Char) As C1.C1Preview.RenderObject
		' Text is cast to String and appended with the given style. The returned object is then
		' cast to RenderObject.
		Return DirectCast(CObj(source.AppendText(DirectCast(CObj(text), String), style)), C1.C1Preview.RenderObject)
	End Function
	
	Friend Shared Function JoinStrings(Of T0 As Class, T1 As Class, T2 As Class, T3 As Class)(ByVal first As T3, ByVal second As T2, ByVal third As T1, ByVal fourth As T0, ByVal keyA As Char, ByVal keyB As Short) As String
		' Each argument must be a String or Nothing. String.Concat treats Nothing as empty, so
		' ("a", Nothing, "b", Nothing) gives "ab".
		Return String.Concat(DirectCast(CObj(first), String), DirectCast(CObj(second), String), DirectCast(CObj(third), String), DirectCast(CObj(fourth), String))
	End Function
	
	Friend Shared Function CreateInstanceFromAssembly(Of T0 As System.Reflection.Assembly, T1 As System.Globalization.CultureInfo, T2 As Class, T3 As System.Reflection.Binder)(ByVal asm As T0, ByVal typeName As T2, ByVal ignoreCase As Boolean, ByVal bindingAttr As System.Reflection.BindingFlags, ByVal binder As T3, ByVal args As Object(), ByVal culture As T1, ByVal activationAttributes As Object(), ByVal keyA As Integer, ByVal keyB As Char) As Object
		' Forwards every argument to Assembly.CreateInstance, which returns Nothing when the type
		' name is not found in that assembly.
		Return asm.CreateInstance(DirectCast(CObj(typeName), String), ignoreCase, bindingAttr, binder, args, culture, activationAttributes)
	End Function
	
	Friend Shared Function GetPageLayout(Of T0 As C1.C1Preview.LayoutChangeNewPage)(ByVal change As T0, ByVal keyA As Short, ByVal keyB As Short) As C1.C1Preview.PageLayout
		Return change.PageLayout
	End Function
	
	Friend Shared Function GetDefaultCursor(ByVal keyA As Integer, ByVal keyB As Short) As System.Windows.Forms.Cursor
		Return System.Windows.Forms.Cursors.Default
	End Function
	
	Friend Shared Function GetCurrentCulture(ByVal keyA As Integer, ByVal keyB As Char) As System.Globalization.CultureInfo
		Return System.Globalization.CultureInfo.CurrentCulture
	End Function
	
	Friend Shared Sub CloseReader(Of T0 As System.IO.StreamReader)(ByVal reader As T0, ByVal keyA As Short, ByVal keyB As Integer)
		reader.Close()
	End Sub
	
	Friend Shared Function ShowCommonDialog(Of T0 As System.Windows.Forms.CommonDialog)(ByVal dialog As T0, ByVal keyA As Char, ByVal keyB As Integer) As System.Windows.Forms.DialogResult
		' Blocks until the user closes the dialog, then returns the chosen result.
		Return dialog.ShowDialog()
	End Function
	
	Friend Shared Function GetSelectedItems(Of T0 As System.Windows.Forms.ListBox)(ByVal list As T0, ByVal keyA As Char, ByVal keyB As Integer) As System.Windows.Forms.ListBox.SelectedObjectCollection
		Return list.SelectedItems
	End Function
	
	Friend Shared Function IsNodeExpanded(Of T0 As System.Windows.Forms.TreeNode)(ByVal node As T0, ByVal keyA As Char, ByVal keyB As Short) As Boolean
		Return node.IsExpanded
	End Function
	
End Class
End Namespace
