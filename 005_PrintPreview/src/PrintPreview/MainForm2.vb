Option Compare Text

Namespace PrintPreview
    Partial Friend NotInheritable Class MainForm2

        ''' <summary>
        ''' Calls the base Form constructor first, then InitializeComponent, so the designer's
        ''' controls are built on an initialized form; any other setup has to follow that call.
        ''' </summary>
        Friend Sub New()
            MyBase.New()

            'この呼び出しは Windows フォーム デザイナで必要です。
            InitializeComponent()

            'InitializeComponentの呼び出しの後で初期化を追加します。
        End Sub

#Region " Property   プロパティ "
        ''' <summary>
        ''' Holds one page's title and nothing else.
        ''' </summary>
        Friend NotInheritable Class PageInfo
            Friend Title As String
        End Class
#End Region
#Region " Method   メソッド "


        '// ヘルプ表示
        ''' <summary>
        ''' [機能] ヘルプを表示する
        ''' </summary>
        ''' <param name="eNavi">ヘルプ表示方法</param>
        Friend Sub ShowHelpTopic(Optional ByVal eNavi As HelpNavigator = HelpNavigator.TableOfContents, Optional ByVal iNaviCode As Int32 = 1)

            ' The file name is joined with no separator, so the directory returned must already
            ' end in one. The form is passed as the help window's parent.
            Dim strHelpFile As String
            '// CHM ファイルパスを生成
            strHelpFile = CodeExtractor.GetAssemblyDirectory() & "topic_print.htm"
            '// ページを表示
            Help.ShowHelp(Me, strHelpFile, eNavi)

        End Sub
#End Region


        ''' <summary>
        ''' Decimal.Compare gives -1, 0 or 1. For example, 1.5 against 2 gives -1, and 2.0 against 2
        ''' gives 0 because trailing zeros do not change a Decimal's value.
        ''' </summary>
        Friend Shared Function CompareDecimals(ByVal first As Decimal, ByVal second As Decimal, ByVal key As Integer, ByVal check As Integer) As Integer
            Return Decimal.Compare(first, second)
        End Function

        ''' <summary>
        ''' The value is boxed and then converted by the Visual Basic CStr rules, so 12 becomes "12"
        ''' and True becomes "True".
        ''' </summary>
        Friend Shared Function ConvertToString(Of T0)(ByVal value As T0, ByVal key As Integer, ByVal check As Integer) As String
            Return CStr(CObj(value))
        End Function

        ''' <summary>
        ''' The DirectCast needs the argument to be a String at run time. File.Exists returns False,
        ''' not an exception, for Nothing, an empty or invalid path, or a directory.
        ''' </summary>
        Friend Shared Function FileExists(Of T0 As Class)(ByVal path As T0, ByVal key As Integer, ByVal check As Char) As Boolean
            Return System.IO.File.Exists(DirectCast(CObj(path), String))
        End Function

        Friend Shared Function GetAnchors(ByVal target As C1.C1Preview.RenderObject, ByVal key As Char, ByVal check As Integer) As C1.C1Preview.C1AnchorCollection
            Return target.Anchors
        End Function

        ''' <summary>
        ''' Len returns 0 when the string is Nothing.
        ''' </summary>
        Friend Shared Function GetLength(Of T0 As Class)(ByVal text As T0, ByVal key As Integer, ByVal check As Integer) As Integer
            Return Len(DirectCast(CObj(text), String))
        End Function

        Friend Shared Function IsLineNumberShown(ByVal source As S1PrintPreviewControl.S1RenderSourceCode, ByVal key As Char, ByVal check As Integer) As Boolean
            Return source.OutputLineNumbers
        End Function

        ''' <summary>
        ''' CInt parses with the current culture and rounds halves to even, so "2.5" gives 2 and
        ''' "3.5" gives 4. Text that is not numeric throws InvalidCastException.
        ''' </summary>
        Friend Shared Function ParseInt(Of T0 As Class)(ByVal text As T0, ByVal key As Char, ByVal check As Integer) As Integer
            Return CInt(DirectCast(CObj(text), String))
        End Function

        ''' <summary>
        ''' Reads from the reader's current position to the end. It returns an empty string if the
        ''' reader is already at the end.
        ''' </summary>
        Friend Shared Function ReadAllText(Of T0 As System.IO.TextReader)(ByVal reader As T0, ByVal key As Char, ByVal check As Integer) As String
            Return reader.ReadToEnd()
        End Function

        Friend Shared Sub SetBreakBefore(Of T0 As C1.C1Preview.RenderObject)(ByVal target As T0, ByVal value As C1.C1Preview.BreakEnum, ByVal key As Integer, ByVal check As Integer)
            target.BreakBefore = value
        End Sub

        Friend Shared Sub SetLayoutChangeBefore(Of T0 As C1.C1Preview.RenderObject, T1 As C1.C1Preview.LayoutChangeBase)(ByVal target As T0, ByVal change As T1, ByVal key As Integer, ByVal check As Integer)
            target.LayoutChangeBefore = change
        End Sub

        ''' <summary>
        ''' The layout comes first in the argument list, even though the settings type is declared
        ''' first.
        ''' </summary>
        Friend Shared Sub SetPageSettings(Of T0 As C1.C1Preview.C1PageSettings, T1 As C1.C1Preview.PageLayout)(ByVal layout As T1, ByVal settings As T0, ByVal key As Integer, ByVal check As Integer)
            layout.PageSettings = settings
        End Sub

        ''' <summary>
        ''' Removes only leading and trailing spaces. Nothing becomes an empty string.
        ''' </summary>
        Friend Shared Function TrimText(Of T0 As Class)(ByVal text As T0, ByVal key As Char, ByVal check As Integer) As String
            Return Trim(DirectCast(CObj(text), String))
        End Function

    End Class
End Namespace
