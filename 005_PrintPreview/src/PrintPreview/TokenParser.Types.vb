Namespace PrintPreview
    Partial Friend NotInheritable Class TokenParser
        Implements IDisposable

        ''' <summary>
        ''' A value type, so a New PrintOptions starts with all its flags False. Assigning it copies
        ''' every flag, so changes to the copy leave the original unchanged.
        ''' </summary>
        Friend Structure PrintOptions
            Public FlagOne As Boolean
            Public FlagTwo As Boolean
            Public FlagThree As Boolean
            Public FlagFour As Boolean
            Public FlagFive As Boolean
            Public FlagSix As Boolean
            Public FlagSeven As Boolean
            Public FlagEight As Boolean
            Public FlagNine As Boolean
            Public FlagTen As Boolean
            ' Whether the options tree lists the pages of these numbers.
            Public ShowPage2 As Boolean
            Public ShowPage7 As Boolean
            Public ShowPage15 As Boolean
        End Structure

        ''' <summary>
        ''' Assigning a KeyPair copies its fields, so changes made through a copy do not reach the
        ''' stored pair.
        ''' </summary>
        Friend Structure KeyPair
            Private _secondKey As ActionKind
            Private _firstKey As KeyBeta
            Private labelSource As TraceLogger2.LabelData

            Friend Property FirstKey As KeyBeta
                Get
                    Return _firstKey
                End Get
                Set(value As KeyBeta)
                    _firstKey = value
                End Set
            End Property

            ''' <summary>
            ''' Label keeps no text of its own; it reads and writes labelSource.Text.
            ''' </summary>
            Friend Property Label As String
                Get
                    Return labelSource.Text
                End Get
                Set(value As String)
                    labelSource.Text = value
                End Set
            End Property

            Friend Property SecondKey As ActionKind
                Get
                    Return _secondKey
                End Get
                Set(value As ActionKind)
                    _secondKey = value
                End Set
            End Property

            Friend Sub SetKind(ByVal kind As ActionKind)
                _secondKey = kind
            End Sub

            Friend Sub SetText(ByVal text As String)
                Label = text
            End Sub

            Friend Sub SetSource(ByVal source As KeyBeta)
                _firstKey = source
            End Sub
        End Structure

        ''' <summary>
        ''' A language; ConfigStore loads a keyword section for 0, 1, 4, 5 and 8, and TextScanner
        ''' scans by the same values. ModeN is value N. The other names of a value are the names
        ''' its callers give it.
        ''' </summary>
        Friend Enum KeyBeta
            VisualBasic = 0
            CSharp = 1
            Aspx = 2
            Html = 3
            CPlusPlus = 4
            JScript = 5
            Xml = 6
            Xaml = 7
            Sql = 8
            PlainText = 9
            Css = 10
            TrimLineEnd = 11
            Preview = 12
            Layout = 13
            Normal = 14
            Refresh = Html
            Basic = VisualBasic
            None = VisualBasic
            [Default] = VisualBasic
            Statement = VisualBasic
            Brace = CSharp
            Web = CSharp
            Cpp = CPlusPlus
            Native = CPlusPlus
            Script = JScript
            Model = JScript
            Setup = Sql
            Markup = Html
            Source = PlainText
            Mode0 = 0
            Mode1 = 1
            Mode2 = 2
            Mode3 = 3
            Mode5 = 5
            Mode6 = 6
            Mode7 = 7
            Mode8 = 8
        End Enum

        Friend Enum ActionKind
            Text
            Comment
            Keyword
            Identifier
            Number
            StringLiteral
            CharLiteral
            InlineCode
            EmbeddedCode
            ServerCode
            ScriptBlock
            StyleBlock
            Attribute
            Word
            [Operator]
            TagName
            Preprocessor
            Region
            Delimiter
            Markup
            DocComment
            ErrorText
            Entity
            Cdata
            LineBreak
            EndOfText
            Declaration
            Doctype
            [Error]
            Hidden
            Literal
            Name
            Plain
            Processing
            QuotedValue
            StringValue
            Value
            Whitespace
        End Enum

        ''' <summary>
        ''' Which routine ParseDocument runs next. The names after Validation are the callers'
        ''' other names of a state that a routine reads: Idle, the reset, and Failed go on with plain
        ''' text; the spaces and "&gt;" after an element or value are read with its attributes; a
        ''' closing tag's name is read as any element name.
        ''' </summary>
        Friend Enum ParseState
            Content
            Markup
            Tag
            TagName
            Attribute
            AttributeValue
            ElementText
            Value
            Text
            Comment
            Declaration
            Processing
            Validation
            Idle = Content
            Failed = Content
            Attributes = Attribute
            Element = Attribute
            CloseTag = TagName
        End Enum
    End Class
End Namespace
