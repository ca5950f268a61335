' Stands in for Visual Studio's code model (EnvDTE FileCodeModel, CodeElement and its kinds, CodeParameter,
' CodeTypeRef): the elements of a Visual Basic or C# file, read from the syntax tree that Roslyn
' parses, with their points in the file.
Imports System.Runtime.InteropServices
Imports CA = Microsoft.CodeAnalysis
Imports VB = Microsoft.CodeAnalysis.VisualBasic
Imports VBS = Microsoft.CodeAnalysis.VisualBasic.Syntax
Imports CS = Microsoft.CodeAnalysis.CSharp
Imports CSS = Microsoft.CodeAnalysis.CSharp.Syntax

Public Class FileCodeModelModel
    Inherits Played

    Private Const E_FAIL As Integer = &H80004005

    Public ReadOnly Property Parent As ItemModel
    Public ReadOnly Property Language As String
    Public ReadOnly Property CodeElements As Items
    Friend ReadOnly Tree As CA.SyntaxTree

    Public Shared Function Parses(path As String) As Boolean
        Return path.EndsWith(".vb", StringComparison.OrdinalIgnoreCase) OrElse path.EndsWith(".cs", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub New(item As ItemModel)
        MyBase.New(GetType(FileCodeModel), GetType(FileCodeModel2))
        Parent = item
        Dim text = File.ReadAllText(item.Path)
        If item.Path.EndsWith(".vb", StringComparison.OrdinalIgnoreCase) Then
            Tree = VB.VisualBasicSyntaxTree.ParseText(text)
            Language = CodeModelLanguageConstants.vsCMLanguageVB
        Else
            Tree = CS.CSharpSyntaxTree.ParseText(text)
            Language = CodeModelLanguageConstants.vsCMLanguageCSharp
        End If
        Dim root As CodeElementModel = Nothing
        If Language = CodeModelLanguageConstants.vsCMLanguageVB AndAlso item.ContainingProject.RootNamespace <> "" Then
            root = New CodeElementModel(Me, Nothing, vsCMElement.vsCMElementNamespace, item.ContainingProject.RootNamespace, Nothing, Nothing)
        End If
        CodeElements = CodeElementModel.ElementsOf(Me, Tree.GetRoot(), root, Me)
    End Sub

    Public ReadOnly Property DTE As Dte
        Get
            Return Parent.DTE
        End Get
    End Property

    Public Function AllElements() As IEnumerable(Of CodeElementModel)
        Return CodeElements.List.Cast(Of CodeElementModel).SelectMany(Function(e) e.WithDescendants())
    End Function

    ''' <summary>
    ''' The innermost element of the given kind that holds the point.
    ''' </summary>
    Public Function CodeElementFromPoint(point As PointModel, scope As vsCMElement) As CodeElementModel
        Dim lines = Tree.GetText().Lines
        Dim position = lines(Math.Min(point.Line, lines.Count) - 1).Start + point.LineCharOffset - 1
        Dim found = AllElements().Where(Function(e) e.Kind = scope AndAlso e.Node.Span.Start <= position AndAlso position <= e.Node.Span.End).
            OrderBy(Function(e) e.Node.Span.Length).FirstOrDefault()
        If found Is Nothing Then Throw New COMException("No " & scope.ToString() & " at this point.", E_FAIL)
        Return found
    End Function

    Public Function Point(position As Integer) As PointModel
        Dim place = Tree.GetLineSpan(New CA.Text.TextSpan(position, 0)).StartLinePosition
        Return New PointModel(Parent.Text, place.Line + 1, place.Character + 1)
    End Function
End Class

''' <summary>
''' An element of a file's code model; one class for every kind, playing the interfaces of its kind.
''' </summary>
Public Class CodeElementModel
    Inherits Played

    Private Const E_FAIL As Integer = &H80004005

    Public ReadOnly Property File As FileCodeModelModel
    Public ReadOnly Property Node As CA.SyntaxNode
    Public ReadOnly Property Kind As vsCMElement
    Public ReadOnly Property Name As String
    Public ReadOnly Property Parent As Object
    Public ReadOnly Property Members As Items
    Public ReadOnly Property Parameters As Items
    Private ReadOnly _container As CodeElementModel
    Private ReadOnly _nameToken As CA.SyntaxToken

    Public Sub New(file As FileCodeModelModel, node As CA.SyntaxNode, kind As vsCMElement, name As String, container As CodeElementModel, parent As Object, Optional nameToken As CA.SyntaxToken = Nothing)
        MyBase.New(InterfacesOf(kind))
        Me.File = file
        Me.Node = node
        Me.Kind = kind
        Me.Name = name
        _container = container
        Me.Parent = parent
        _nameToken = nameToken
        Members = If(node Is Nothing, New Items(Me, Function(e) DirectCast(e, CodeElementModel).Name, GetType(CodeElements)), ElementsOf(file, node, Me, Me))
        Parameters = New Items(Me, Function(p) DirectCast(p, ParameterModel).Name, GetType(CodeElements))
        Dim list = If(node Is Nothing, Nothing, Header(node).ChildNodes().FirstOrDefault(Function(n) TypeOf n Is VBS.ParameterListSyntax OrElse TypeOf n Is CSS.BaseParameterListSyntax))
        If list IsNot Nothing Then Parameters.List.AddRange(list.ChildNodes().Select(Function(p) New ParameterModel(Me, p)))
    End Sub

    Private Shared Function InterfacesOf(kind As vsCMElement) As Type()
        Dim own As Type() = {}
        Select Case kind
            Case vsCMElement.vsCMElementNamespace : own = {GetType(CodeNamespace)}
            Case vsCMElement.vsCMElementClass, vsCMElement.vsCMElementModule : own = {GetType(CodeClass), GetType(CodeClass2), GetType(CodeType)}
            Case vsCMElement.vsCMElementStruct : own = {GetType(CodeStruct), GetType(CodeType)}
            Case vsCMElement.vsCMElementInterface : own = {GetType(CodeInterface), GetType(CodeType)}
            Case vsCMElement.vsCMElementEnum : own = {GetType(CodeEnum), GetType(CodeType)}
            Case vsCMElement.vsCMElementDelegate : own = {GetType(CodeDelegate), GetType(CodeType)}
            Case vsCMElement.vsCMElementFunction : own = {GetType(CodeFunction)}
            Case vsCMElement.vsCMElementProperty : own = {GetType(CodeProperty)}
            Case vsCMElement.vsCMElementVariable : own = {GetType(CodeVariable)}
            Case vsCMElement.vsCMElementEvent : own = {GetType(CodeEvent)}
            Case vsCMElement.vsCMElementImportStmt : own = {GetType(CodeImport)}
            Case vsCMElement.vsCMElementAttribute : own = {GetType(CodeAttribute)}
        End Select
        Return {GetType(CodeElement), GetType(CodeElement2)}.Concat(own).ToArray()
    End Function

    ''' <summary>
    ''' The elements among a node's children. A Visual Basic file's elements sit in the project's
    ''' root namespace, which is given as the container.
    ''' </summary>
    Public Shared Function ElementsOf(file As FileCodeModelModel, node As CA.SyntaxNode, container As CodeElementModel, parent As Object) As Items
        Dim result As New Items(parent, Function(e) DirectCast(e, CodeElementModel).Name, GetType(CodeElements))
        If Not IsContainer(node) Then Return result
        For Each child In node.ChildNodes()
            For Each found In Describe(child)
                result.List.Add(New CodeElementModel(file, child, found.Kind, ElementName(child, found.Name), container, parent, found.Name))
            Next
        Next
        Return result
    End Function

    Private Shared Function IsContainer(node As CA.SyntaxNode) As Boolean
        Return TypeOf node Is VBS.CompilationUnitSyntax OrElse TypeOf node Is VBS.NamespaceBlockSyntax OrElse TypeOf node Is VBS.TypeBlockSyntax OrElse TypeOf node Is VBS.EnumBlockSyntax OrElse
               TypeOf node Is CSS.CompilationUnitSyntax OrElse TypeOf node Is CSS.BaseNamespaceDeclarationSyntax OrElse TypeOf node Is CSS.BaseTypeDeclarationSyntax
    End Function

    ''' <summary>
    ''' A namespace, an import or an option is named as written; other elements by their
    ''' identifier.
    ''' </summary>
    Private Shared Function ElementName(node As CA.SyntaxNode, token As CA.SyntaxToken) As String
        Select Case True
            Case TypeOf node Is VBS.NamespaceBlockSyntax : Return DirectCast(node, VBS.NamespaceBlockSyntax).NamespaceStatement.Name.ToString()
            Case TypeOf node Is CSS.BaseNamespaceDeclarationSyntax : Return DirectCast(node, CSS.BaseNamespaceDeclarationSyntax).Name.ToString()
            Case TypeOf node Is VBS.ImportsStatementSyntax : Return DirectCast(node, VBS.ImportsStatementSyntax).ImportsClauses.ToString()
            Case TypeOf node Is CSS.UsingDirectiveSyntax : Return DirectCast(node, CSS.UsingDirectiveSyntax).NamespaceOrType.ToString()
            Case TypeOf node Is VBS.OptionStatementSyntax : Return node.ToString()
        End Select
        Return token.ValueText
    End Function

    ''' <summary>
    ''' The statement that opens a Visual Basic block, which holds its attributes and parameters;
    ''' other nodes hold them themselves.
    ''' </summary>
    Private Shared Function Header(node As CA.SyntaxNode) As CA.SyntaxNode
        Select Case True
            Case TypeOf node Is VBS.MethodBlockBaseSyntax : Return DirectCast(node, VBS.MethodBlockBaseSyntax).BlockStatement
            Case TypeOf node Is VBS.PropertyBlockSyntax : Return DirectCast(node, VBS.PropertyBlockSyntax).PropertyStatement
            Case TypeOf node Is VBS.EventBlockSyntax : Return DirectCast(node, VBS.EventBlockSyntax).EventStatement
            Case TypeOf node Is VBS.TypeBlockSyntax : Return DirectCast(node, VBS.TypeBlockSyntax).BlockStatement
            Case TypeOf node Is VBS.EnumBlockSyntax : Return DirectCast(node, VBS.EnumBlockSyntax).EnumStatement
            Case TypeOf node Is VBS.NamespaceBlockSyntax : Return DirectCast(node, VBS.NamespaceBlockSyntax).NamespaceStatement
        End Select
        Return node
    End Function

    ''' <summary>
    ''' What code elements a syntax node is: a kind and a name for each; a field declaration is one
    ''' variable for each name it declares.
    ''' </summary>
    Private Shared Function Describe(node As CA.SyntaxNode) As IEnumerable(Of (Kind As vsCMElement, Name As CA.SyntaxToken))
        Dim one = Function(kind As vsCMElement, name As CA.SyntaxToken) {(kind, name)}
        Select Case True
            ' Visual Basic
            Case TypeOf node Is VBS.OptionStatementSyntax : Return one(vsCMElement.vsCMElementOptionStmt, DirectCast(node, VBS.OptionStatementSyntax).NameKeyword)
            Case TypeOf node Is VBS.ImportsStatementSyntax : Return one(vsCMElement.vsCMElementImportStmt, node.DescendantTokens().Skip(1).FirstOrDefault())
            Case TypeOf node Is VBS.NamespaceBlockSyntax : Return one(vsCMElement.vsCMElementNamespace, DirectCast(node, VBS.NamespaceBlockSyntax).NamespaceStatement.Name.GetLastToken())
            Case TypeOf node Is VBS.ModuleBlockSyntax : Return one(vsCMElement.vsCMElementModule, DirectCast(node, VBS.TypeBlockSyntax).BlockStatement.Identifier)
            Case TypeOf node Is VBS.ClassBlockSyntax : Return one(vsCMElement.vsCMElementClass, DirectCast(node, VBS.TypeBlockSyntax).BlockStatement.Identifier)
            Case TypeOf node Is VBS.StructureBlockSyntax : Return one(vsCMElement.vsCMElementStruct, DirectCast(node, VBS.TypeBlockSyntax).BlockStatement.Identifier)
            Case TypeOf node Is VBS.InterfaceBlockSyntax : Return one(vsCMElement.vsCMElementInterface, DirectCast(node, VBS.TypeBlockSyntax).BlockStatement.Identifier)
            Case TypeOf node Is VBS.EnumBlockSyntax : Return one(vsCMElement.vsCMElementEnum, DirectCast(node, VBS.EnumBlockSyntax).EnumStatement.Identifier)
            Case TypeOf node Is VBS.DelegateStatementSyntax : Return one(vsCMElement.vsCMElementDelegate, DirectCast(node, VBS.DelegateStatementSyntax).Identifier)
            Case TypeOf node Is VBS.MethodBlockBaseSyntax : Return Describe(DirectCast(node, VBS.MethodBlockBaseSyntax).BlockStatement)
            Case TypeOf node Is VBS.MethodStatementSyntax : Return one(vsCMElement.vsCMElementFunction, DirectCast(node, VBS.MethodStatementSyntax).Identifier)
            Case TypeOf node Is VBS.SubNewStatementSyntax : Return one(vsCMElement.vsCMElementFunction, DirectCast(node, VBS.SubNewStatementSyntax).NewKeyword)
            Case TypeOf node Is VBS.OperatorStatementSyntax : Return one(vsCMElement.vsCMElementFunction, DirectCast(node, VBS.OperatorStatementSyntax).OperatorToken)
            Case TypeOf node Is VBS.DeclareStatementSyntax : Return one(vsCMElement.vsCMElementFunction, DirectCast(node, VBS.DeclareStatementSyntax).Identifier)
            Case TypeOf node Is VBS.PropertyBlockSyntax : Return Describe(DirectCast(node, VBS.PropertyBlockSyntax).PropertyStatement)
            Case TypeOf node Is VBS.PropertyStatementSyntax : Return one(vsCMElement.vsCMElementProperty, DirectCast(node, VBS.PropertyStatementSyntax).Identifier)
            Case TypeOf node Is VBS.EventBlockSyntax : Return Describe(DirectCast(node, VBS.EventBlockSyntax).EventStatement)
            Case TypeOf node Is VBS.EventStatementSyntax : Return one(vsCMElement.vsCMElementEvent, DirectCast(node, VBS.EventStatementSyntax).Identifier)
            Case TypeOf node Is VBS.FieldDeclarationSyntax
                Return DirectCast(node, VBS.FieldDeclarationSyntax).Declarators.SelectMany(Function(d) d.Names).Select(Function(n) (vsCMElement.vsCMElementVariable, n.Identifier))
            Case TypeOf node Is VBS.EnumMemberDeclarationSyntax : Return one(vsCMElement.vsCMElementVariable, DirectCast(node, VBS.EnumMemberDeclarationSyntax).Identifier)
            ' C#
            Case TypeOf node Is CSS.UsingDirectiveSyntax : Return one(vsCMElement.vsCMElementImportStmt, DirectCast(node, CSS.UsingDirectiveSyntax).Name.GetLastToken())
            Case TypeOf node Is CSS.BaseNamespaceDeclarationSyntax : Return one(vsCMElement.vsCMElementNamespace, DirectCast(node, CSS.BaseNamespaceDeclarationSyntax).Name.GetLastToken())
            Case TypeOf node Is CSS.ClassDeclarationSyntax, TypeOf node Is CSS.RecordDeclarationSyntax : Return one(vsCMElement.vsCMElementClass, DirectCast(node, CSS.BaseTypeDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.StructDeclarationSyntax : Return one(vsCMElement.vsCMElementStruct, DirectCast(node, CSS.BaseTypeDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.InterfaceDeclarationSyntax : Return one(vsCMElement.vsCMElementInterface, DirectCast(node, CSS.BaseTypeDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.EnumDeclarationSyntax : Return one(vsCMElement.vsCMElementEnum, DirectCast(node, CSS.BaseTypeDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.DelegateDeclarationSyntax : Return one(vsCMElement.vsCMElementDelegate, DirectCast(node, CSS.DelegateDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.MethodDeclarationSyntax : Return one(vsCMElement.vsCMElementFunction, DirectCast(node, CSS.MethodDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.ConstructorDeclarationSyntax : Return one(vsCMElement.vsCMElementFunction, DirectCast(node, CSS.ConstructorDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.DestructorDeclarationSyntax : Return one(vsCMElement.vsCMElementFunction, DirectCast(node, CSS.DestructorDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.OperatorDeclarationSyntax : Return one(vsCMElement.vsCMElementFunction, DirectCast(node, CSS.OperatorDeclarationSyntax).OperatorToken)
            Case TypeOf node Is CSS.ConversionOperatorDeclarationSyntax : Return one(vsCMElement.vsCMElementFunction, DirectCast(node, CSS.ConversionOperatorDeclarationSyntax).Type.GetLastToken())
            Case TypeOf node Is CSS.PropertyDeclarationSyntax : Return one(vsCMElement.vsCMElementProperty, DirectCast(node, CSS.PropertyDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.IndexerDeclarationSyntax : Return one(vsCMElement.vsCMElementProperty, DirectCast(node, CSS.IndexerDeclarationSyntax).ThisKeyword)
            Case TypeOf node Is CSS.EventDeclarationSyntax : Return one(vsCMElement.vsCMElementEvent, DirectCast(node, CSS.EventDeclarationSyntax).Identifier)
            Case TypeOf node Is CSS.BaseFieldDeclarationSyntax
                Return DirectCast(node, CSS.BaseFieldDeclarationSyntax).Declaration.Variables.Select(
                    Function(v) (If(TypeOf node Is CSS.EventFieldDeclarationSyntax, vsCMElement.vsCMElementEvent, vsCMElement.vsCMElementVariable), v.Identifier))
            Case TypeOf node Is CSS.EnumMemberDeclarationSyntax : Return one(vsCMElement.vsCMElementVariable, DirectCast(node, CSS.EnumMemberDeclarationSyntax).Identifier)
        End Select
        Return {}
    End Function

    Public ReadOnly Property FullName As String
        Get
            Select Case Kind
                Case vsCMElement.vsCMElementImportStmt, vsCMElement.vsCMElementOptionStmt, vsCMElement.vsCMElementAttribute
                    Return Name
            End Select
            Return If(_container Is Nothing, Name, _container.FullName & "." & Name)
        End Get
    End Property

    Public ReadOnly Property Language As String
        Get
            Return File.Language
        End Get
    End Property

    Public ReadOnly Property ProjectItem As ItemModel
        Get
            Return File.Parent
        End Get
    End Property

    Public ReadOnly Property DTE As Dte
        Get
            Return File.DTE
        End Get
    End Property

    Public ReadOnly Property Children As Items
        Get
            Return If(Kind = vsCMElement.vsCMElementFunction, Parameters, Members)
        End Get
    End Property

    Public ReadOnly Property IsCodeType As Boolean
        Get
            Return InterfacesOf(Kind).Contains(GetType(CodeType))
        End Get
    End Property

    Public ReadOnly Property InfoLocation As vsCMInfoLocation
        Get
            Return vsCMInfoLocation.vsCMInfoLocationProject
        End Get
    End Property

    Public ReadOnly Property StartPoint As PointModel
        Get
            Return GetStartPoint(vsCMPart.vsCMPartWholeWithAttributes)
        End Get
    End Property

    Public ReadOnly Property EndPoint As PointModel
        Get
            Return GetEndPoint(vsCMPart.vsCMPartWholeWithAttributes)
        End Get
    End Property

    Public Function GetStartPoint(part As vsCMPart) As PointModel
        Return File.Point(PartSpan(part).Start)
    End Function

    Public Function GetEndPoint(part As vsCMPart) As PointModel
        Return File.Point(PartSpan(part).End)
    End Function

    Public Function WithDescendants() As IEnumerable(Of CodeElementModel)
        Return {Me}.Concat(Members.List.Cast(Of CodeElementModel).SelectMany(Function(e) e.WithDescendants()))
    End Function

    ''' <summary>
    ''' The span of a part of the element: with or without its attributes, its header (the
    ''' declaration line or lines), or its body between the header and the end.
    ''' </summary>
    Private Function PartSpan(part As vsCMPart) As CA.Text.TextSpan
        Dim whole = Node.Span
        Dim opening = Header(Node)
        Dim attributes = opening.ChildNodes().Where(Function(n) TypeOf n Is VBS.AttributeListSyntax OrElse TypeOf n Is CSS.AttributeListSyntax).ToList()
        Dim bareStart = If(attributes.Count = 0, whole.Start, attributes.Last().GetLastToken().GetNextToken().SpanStart)
        Dim bodyStart = -1, bodyEnd = -1
        If opening IsNot Node Then
            Dim lines = File.Tree.GetText().Lines
            bodyStart = lines(Math.Min(lines.GetLineFromPosition(opening.Span.End).LineNumber + 1, lines.Count - 1)).Start
            bodyEnd = lines.GetLineFromPosition(Node.ChildNodes().Last().SpanStart).Start
        Else
            Dim brace = Node.DescendantTokens(Function(n) n Is Node OrElse TypeOf n Is CSS.BlockSyntax OrElse TypeOf n Is CSS.AccessorListSyntax).
                FirstOrDefault(Function(t) t.RawKind = CS.SyntaxKind.OpenBraceToken)
            If brace.RawKind <> 0 Then
                bodyStart = brace.Span.End
                bodyEnd = brace.Parent.ChildTokens().Last().SpanStart
            End If
        End If
        Select Case part
            Case vsCMPart.vsCMPartWholeWithAttributes
                Return whole
            Case vsCMPart.vsCMPartWhole
                Return CA.Text.TextSpan.FromBounds(bareStart, whole.End)
            Case vsCMPart.vsCMPartHeader, vsCMPart.vsCMPartHeaderWithAttributes
                Dim headerEnd = If(bodyStart < 0, whole.End, If(opening IsNot Node, opening.Span.End, Node.FindToken(bodyStart - 1).GetPreviousToken().Span.End))
                Return CA.Text.TextSpan.FromBounds(If(part = vsCMPart.vsCMPartHeader, bareStart, whole.Start), headerEnd)
            Case vsCMPart.vsCMPartBody, vsCMPart.vsCMPartBodyWithDelimiter
                If bodyStart < 0 Then Throw New COMException(Name & " has no body.", E_FAIL)
                Return If(part = vsCMPart.vsCMPartBody, CA.Text.TextSpan.FromBounds(bodyStart, Math.Max(bodyStart, bodyEnd)), CA.Text.TextSpan.FromBounds(bodyStart - 1, bodyEnd + 1))
            Case vsCMPart.vsCMPartAttributes, vsCMPart.vsCMPartAttributesWithDelimiter
                If attributes.Count = 0 Then Throw New COMException(Name & " has no attributes.", E_FAIL)
                Return CA.Text.TextSpan.FromBounds(attributes.First().SpanStart, attributes.Last().Span.End)
        End Select
        ' The name, and the place that navigation goes to.
        Return If(_nameToken.RawKind = 0, whole, _nameToken.Span)
    End Function
End Class

Public Class ParameterModel
    Inherits Played

    Public ReadOnly Property Parent As CodeElementModel
    Public ReadOnly Property Name As String
    Public ReadOnly Property Type As TypeRefModel
    Private ReadOnly _node As CA.SyntaxNode

    Public Sub New(parent As CodeElementModel, node As CA.SyntaxNode)
        MyBase.New(GetType(CodeParameter), GetType(CodeElement))
        Me.Parent = parent
        _node = node
        Dim vbParameter = TryCast(node, VBS.ParameterSyntax)
        If vbParameter IsNot Nothing Then
            Name = vbParameter.Identifier.Identifier.ValueText
            Type = New TypeRefModel(If(vbParameter.AsClause?.Type.ToString(), "Object"))
        Else
            Dim csParameter = DirectCast(node, CSS.ParameterSyntax)
            Name = csParameter.Identifier.ValueText
            Type = New TypeRefModel(If(csParameter.Type?.ToString(), "object"))
        End If
    End Sub

    Public ReadOnly Property Kind As vsCMElement
        Get
            Return vsCMElement.vsCMElementParameter
        End Get
    End Property

    Public ReadOnly Property FullName As String
        Get
            Return Name
        End Get
    End Property

    Public ReadOnly Property StartPoint As PointModel
        Get
            Return Parent.File.Point(_node.SpanStart)
        End Get
    End Property

    Public ReadOnly Property EndPoint As PointModel
        Get
            Return Parent.File.Point(_node.Span.End)
        End Get
    End Property
End Class

''' <summary>
''' A type as the file writes it.
''' </summary>
Public Class TypeRefModel
    Inherits Played

    Public ReadOnly Property AsString As String

    Public Sub New(written As String)
        MyBase.New(GetType(CodeTypeRef))
        AsString = written
    End Sub

    Public ReadOnly Property AsFullName As String
        Get
            Return AsString
        End Get
    End Property
End Class
