' A stateless module of thin generic wrappers, each forwarding one property read, property write
' or method call to the argument it receives. Each wrapper returns or assigns exactly what the
' underlying member does, so any exception it raises reaches the caller unchanged. Type parameters
' constrained only to Class are cast to String at the call, so an argument of any other reference
' type fails with InvalidCastException.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports C1.C1Preview
Imports OutlinesSupport

Namespace PrintPreview
    <HideModuleName()> _
    Friend Module SettingsAccess
        <System.ComponentModel.Design.HelpKeyword("My.Settings")> _
        Friend ReadOnly Property AppSettings() As Global.VSNETcodePrint2010.Settings
            Get
                ' Settings.Default is one shared instance, so every caller reads and writes the
                ' same settings values.
                Return Global.VSNETcodePrint2010.Settings.Default
            End Get
        End Property

        Friend Function CloneArrayList(Of T0 As ArrayList)(ByVal list As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Object
            ' ArrayList.Clone makes a shallow copy: the new list holds references to the same
            ' elements as the original.
            Return list.Clone()
        End Function

        Friend Function ToUpperText(Of T0 As CultureInfo, T1 As Class)(ByVal text As T1, ByVal culture As T0, ByVal key1 As Integer, ByVal key2 As Short) As String
            ' A Nothing text passes the DirectCast as Nothing, and the ToUpper call then throws
            ' NullReferenceException.
            Return DirectCast(CObj(text), String).ToUpper(culture)
        End Function

        Friend Function GetObjectType(Of T0)(ByVal value As T0, ByVal key1 As Char, ByVal key2 As Integer) As Type
            ' GetType reports the runtime type, not T0: a String passed with T0 as Object yields
            ' String.
            Return CObj(value).GetType()
        End Function

        Friend Sub SetFlowAlign(Of T0 As Style)(ByVal target As T0, ByVal align As FlowAlignEnum, ByVal key1 As Char, ByVal key2 As Short)
            target.FlowAlign = align
        End Sub

        Friend Sub SaveXmlDocument(Of T0 As XmlDocument, T1 As Class)(ByVal document As T0, ByVal fileName As T1, ByVal key1 As Char, ByVal key2 As Short)
            ' XmlDocument.Save overwrites any existing file at that path.
            document.Save(DirectCast(CObj(fileName), String))
        End Sub

        Friend Sub DeleteFile(Of T0 As Class)(ByVal fileName As T0, ByVal key1 As Integer, ByVal key2 As Integer)
            ' File.Delete raises no error when the file is already absent.
            File.Delete(DirectCast(CObj(fileName), String))
        End Sub

        Friend Function GetIndexEntryStyles(Of T0 As RenderIndex)(ByVal index As T0, ByVal key1 As Integer, ByVal key2 As Short) As IndexEntryStyles
            ' TryCast returns Nothing when EntryStyles is not an IndexEntryStyles, so callers get
            ' Nothing rather than an exception.
            Return TryCast(index.EntryStyles, IndexEntryStyles)
        End Function

        Friend Function IsOutlineExpanded(Of T0 As Outline)(ByVal outlineItem As T0, ByVal key1 As Short, ByVal key2 As Char) As Boolean
            Return outlineItem.IsExpanded
        End Function

        Friend Function GetControlCollection(Of T0 As Control)(ByVal target As T0, ByVal key1 As Char, ByVal key2 As Integer) As Control.ControlCollection
            Return target.Controls
        End Function

        Friend Sub WriteLineText(Of T0 As TextWriter, T1 As Class)(ByVal writer As T0, ByVal text As T1, ByVal key1 As Integer, ByVal key2 As Char)
            writer.WriteLine(DirectCast(CObj(text), String))
        End Sub

        Friend Sub AddImageToDocument(Of T0 As S1PrintPreviewControl.S1PrintDocument, T1 As Class, T2 As Class)(ByVal document As T0, ByVal first As T1, ByVal second As T2, ByVal key1 As Char, ByVal key2 As Short)
            document.AddImage(DirectCast(CObj(first), String), DirectCast(CObj(second), String))
        End Sub

        Friend Sub SetProgressMinimum(Of T0 As ProgressBar)(ByVal bar As T0, ByVal minimum As Integer, ByVal key1 As Integer, ByVal key2 As Char)
            ' A negative minimum throws ArgumentException; a minimum above Maximum also raises
            ' Maximum to that value.
            bar.Minimum = minimum
        End Sub

        Friend Sub SetToolBarAutoSize(Of T0 As ToolBar)(ByVal bar As T0, ByVal autoSize As Boolean, ByVal key1 As Char, ByVal key2 As Char)
            bar.AutoSize = autoSize
        End Sub

        Friend Sub SetComboBoxBackColor(Of T0 As ComboBox)(ByVal combo As T0, ByVal backColor As Color, ByVal key1 As Integer, ByVal key2 As Short)
            combo.BackColor = backColor
        End Sub
    End Module
End Namespace
