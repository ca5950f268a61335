Option Compare Text
Option Strict On
Option Explicit On

Namespace PrintPreview

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources2

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("PrintPreview.Resources2", GetType(Resources2).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property GetPageBitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("320x240", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property GetPrintBitmap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("640x480", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Function IndexOfText(ByVal start As Integer, ByVal text As String, ByVal search As String, ByVal compare As CompareMethod, ByVal key1 As Integer, ByVal key2 As Char) As Integer
            Return InStr(start, text, search, compare)
        End Function

        Friend Function GetGroups(ByVal match As Global.System.Text.RegularExpressions.Match, ByVal key1 As Integer, ByVal key2 As Char) As Global.System.Text.RegularExpressions.GroupCollection
            Return match.Groups
        End Function

        '''<summary>
        '''  A negative line makes the source's next line number 1 again; any other value lets the
        '''  numbers run on.
        '''</summary>
        Friend Sub RenderSourceLine(ByVal source As Global.S1PrintPreviewControl.S1RenderSourceCode, ByVal line As Integer, ByVal key1 As Integer, ByVal key2 As Integer)
            source.ResetLineNumber = line < 0
        End Sub

        Friend NotInheritable Class ScanState
            Friend IsLoaded As Boolean
            Friend Cache As SortedList
            Friend Source As PrintIndexBuilder
            Friend Index As SortedList
            Friend IsDirty As Boolean
        End Class

        Friend NotInheritable Class LayoutMetrics
            Friend Width As Integer
            Friend Height As Integer
            Friend Left As Integer
            Friend Top As Integer
            Friend Right As Integer
            Friend Bottom As Integer
            Friend Margin As Integer
            Friend Padding As Integer
            Friend Spacing As Integer
            Friend Offset As Integer
            Friend Gap As Integer
            Friend Indent As Integer
            Friend Extent As Integer
            Friend Style As Integer
            Friend Rows As Integer
            Friend Columns As Integer
        End Class
    End Module
End Namespace
