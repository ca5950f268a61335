Option Compare Text

Namespace PrintPreview
    Partial Friend NotInheritable Class MainForm2

        Friend Sub New()
            MyBase.New()

            'この呼び出しは Windows フォーム デザイナで必要です。
            InitializeComponent()

            'InitializeComponentの呼び出しの後で初期化を追加します。
        End Sub

#Region " Property   プロパティ "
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


    End Class
End Namespace
