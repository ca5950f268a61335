Namespace PrintPreview
    Partial Friend NotInheritable Class TokenParser
        Implements IDisposable

        ''' <summary>
        ''' A value type, so a New PrintOptions starts with all ten flags False. Assigning it copies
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
        End Structure
    End Class
End Namespace
