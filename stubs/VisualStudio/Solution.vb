' Stands in for Visual Studio's solution model (EnvDTE Solution, Project, ProjectItem, their
' collections and properties, and VSLangProj's VSProject references): a folder, a .sln or a
' project file opened as a solution, with projects and items read from the files themselves.
Imports System.Xml.Linq
Imports System.Text.RegularExpressions

''' <summary>
''' The automation model's collections: Projects, ProjectItems, CodeElements, Properties and so on.
''' Item takes a one-based index or a name.
''' </summary>
Public Class Items
    Inherits Played

    Public ReadOnly List As New List(Of Played)
    Private ReadOnly _parent As Object
    Private ReadOnly _keyOf As Func(Of Object, String)

    Public Sub New(parent As Object, keyOf As Func(Of Object, String), ParamArray plays As Type())
        MyBase.New(plays.Concat({GetType(IEnumerable)}).ToArray())
        _parent = parent
        _keyOf = keyOf
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public ReadOnly Property Parent As Object
        Get
            Return _parent
        End Get
    End Property

    Public Overridable Function Item(index As Object) As Object
        If TypeOf index Is String Then
            Dim found = List.FirstOrDefault(Function(p) String.Equals(_keyOf(p), CStr(index), StringComparison.OrdinalIgnoreCase))
            If found IsNot Nothing Then Return found
        ElseIf IsNumeric(index) AndAlso CInt(index) >= 1 AndAlso CInt(index) <= List.Count Then
            Return List(CInt(index) - 1)
        End If
        Throw New ArgumentException("No item " & CStr(index) & " in this collection.")
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return Enumerate(List)
    End Function
End Class

''' <summary>
''' A named value of Properties: project, configuration and options page properties.
''' </summary>
Public Class PropertyModel
    Inherits Played

    Public ReadOnly Property Name As String
    Public ReadOnly Property Value As Object
    Public ReadOnly Property [Object] As Object

    Public Sub New(name As String, value As Object, Optional objectValue As Object = Nothing)
        MyBase.New(GetType([Property]))
        Me.Name = name
        Me.Value = value
        [Object] = objectValue
    End Sub

    Public Shared Function Collection(parent As Object, values As IEnumerable(Of PropertyModel)) As Items
        Dim result As New Items(parent, Function(p) DirectCast(p, PropertyModel).Name, GetType(Properties))
        result.List.AddRange(values)
        Return result
    End Function
End Class

''' <summary>
''' The opened solution: a .sln, the projects of a folder, or a folder taken as one project.
''' </summary>
Public Class SolutionModel
    Inherits Played

    Public ReadOnly Property DTE As Dte
    Public ReadOnly Property FullName As String
    Public ReadOnly Property Projects As Items

    Public Sub New(dte As Dte, path As String)
        MyBase.New(GetType(Solution), GetType(_Solution), GetType(Solution2))
        Me.DTE = dte
        Projects = New Items(Me, Function(p) DirectCast(p, ProjectModel).Name, GetType(Projects))
        path = IO.Path.GetFullPath(path)
        Dim projectFiles As IEnumerable(Of String)
        If Directory.Exists(path) Then
            Dim solutions = Directory.GetFiles(path, "*.sln")
            If solutions.Length > 0 Then
                FullName = solutions(0)
                projectFiles = ReadSolution(FullName)
            Else
                FullName = IO.Path.Combine(path, IO.Path.GetFileName(path.TrimEnd(IO.Path.DirectorySeparatorChar)) & ".sln")
                projectFiles = Directory.GetFiles(path, "*.*proj", SearchOption.AllDirectories).Where(Function(f) IsProjectFile(f) AndAlso Not IsBuildOutput(f.Substring(path.Length)))
                If Not projectFiles.Any() Then projectFiles = {path}
            End If
        ElseIf IsProjectFile(path) Then
            FullName = IO.Path.ChangeExtension(path, ".sln")
            projectFiles = {path}
        Else
            FullName = path
            projectFiles = ReadSolution(path)
        End If
        For Each projectFile In projectFiles
            Projects.List.Add(New ProjectModel(Me, projectFile))
        Next
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Projects.Count
        End Get
    End Property

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(FullName)
        End Get
    End Property

    Public ReadOnly Property Folder As String
        Get
            Return IO.Path.GetDirectoryName(FullName)
        End Get
    End Property

    ''' <summary>
    ''' Every item of every project, folders included, depth first.
    ''' </summary>
    Public Function AllItems() As IEnumerable(Of ItemModel)
        Return Projects.List.Cast(Of ProjectModel).SelectMany(Function(p) p.AllItems())
    End Function

    Public Shared Function IsProjectFile(path As String) As Boolean
        Return path.EndsWith(".vbproj", StringComparison.OrdinalIgnoreCase) OrElse path.EndsWith(".csproj", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function IsBuildOutput(path As String) As Boolean
        Return path.Split(IO.Path.DirectorySeparatorChar).Any(Function(part) part = "bin" OrElse part = "obj" OrElse part.StartsWith("."))
    End Function

    ''' <summary>
    ''' The project files that a .sln lists: Project("{kind}") = "Name", "relative path", "{guid}".
    ''' </summary>
    Private Shared Function ReadSolution(path As String) As IEnumerable(Of String)
        Dim folder = IO.Path.GetDirectoryName(path)
        Return Regex.Matches(File.ReadAllText(path), "^Project\(""[^""]*""\)\s*=\s*""[^""]*""\s*,\s*""([^""]+)""", RegexOptions.Multiline).
            Cast(Of Match)().
            Select(Function(m) IO.Path.GetFullPath(IO.Path.Combine(folder, m.Groups(1).Value.Replace("\"c, IO.Path.DirectorySeparatorChar)))).
            Where(Function(f) IsProjectFile(f) AndAlso File.Exists(f)).ToList()
    End Function
End Class

''' <summary>
''' A project: a .vbproj or .csproj, or a folder taken as a project of all its files.
''' </summary>
Public Class ProjectModel
    Inherits Played

    Public ReadOnly Property Solution As SolutionModel
    Public ReadOnly Property FullName As String
    Public ReadOnly Property Name As String
    Public ReadOnly Property Kind As String
    Public ReadOnly Property ProjectItems As Items
    Public ReadOnly Property Properties As Items
    Public ReadOnly Property ConfigurationManager As ConfigurationManagerModel
    Public ReadOnly Property [Object] As VSProjectModel
    Public ReadOnly Property Folder As String
    Public ReadOnly Property RootNamespace As String

    Private ReadOnly _document As XDocument

    Public Sub New(solution As SolutionModel, path As String)
        MyBase.New(GetType(Project))
        Me.Solution = solution
        FullName = path
        ProjectItems = New Items(Me, Function(i) DirectCast(i, ItemModel).Name, GetType(ProjectItems))
        Dim files As IEnumerable(Of String)
        If Directory.Exists(path) Then
            Folder = path
            Name = IO.Path.GetFileName(path.TrimEnd(IO.Path.DirectorySeparatorChar))
            files = SourceFiles()
            Dim vbFiles = files.Count(Function(f) f.EndsWith(".vb", StringComparison.OrdinalIgnoreCase))
            Kind = If(vbFiles >= files.Count(Function(f) f.EndsWith(".cs", StringComparison.OrdinalIgnoreCase)), VSLangProj.PrjKind.prjKindVBProject, VSLangProj.PrjKind.prjKindCSharpProject)
            _document = New XDocument(New XElement("Project"))
        Else
            Folder = IO.Path.GetDirectoryName(path)
            Name = IO.Path.GetFileNameWithoutExtension(path)
            Kind = If(path.EndsWith(".vbproj", StringComparison.OrdinalIgnoreCase), VSLangProj.PrjKind.prjKindVBProject, VSLangProj.PrjKind.prjKindCSharpProject)
            _document = XDocument.Load(path)
            files = ProjectFiles()
        End If
        Dim values = ReadProperties(Function(condition) condition = "")
        ' MSBuild names the root namespace after the project; a folder has none.
        RootNamespace = If(values.ContainsKey("RootNamespace"), values("RootNamespace"), If(Directory.Exists(path), "", Name))
        values("RootNamespace") = RootNamespace
        If Not values.ContainsKey("AssemblyName") Then values("AssemblyName") = Name
        values("FullPath") = Folder & IO.Path.DirectorySeparatorChar
        values("LocalPath") = values("FullPath")
        values("FileName") = IO.Path.GetFileName(path)
        Properties = PropertyModel.Collection(Me, values.Select(Function(v) New PropertyModel(v.Key, v.Value)))
        ConfigurationManager = New ConfigurationManagerModel(Me, ReadProperties(Function(condition) condition = "" OrElse condition.Contains("Debug")))
        [Object] = New VSProjectModel(Me, _document)
        For Each file In files.Distinct(StringComparer.OrdinalIgnoreCase)
            AddItem(file)
        Next
    End Sub

    Public ReadOnly Property DTE As Dte
        Get
            Return Solution.DTE
        End Get
    End Property

    ''' <summary>
    ''' The project file's path relative to the solution's folder.
    ''' </summary>
    Public ReadOnly Property UniqueName As String
        Get
            Dim root = Solution.Folder & IO.Path.DirectorySeparatorChar
            Return If(FullName.StartsWith(root), FullName.Substring(root.Length), FullName)
        End Get
    End Property

    Public Function AllItems() As IEnumerable(Of ItemModel)
        Return ProjectItems.List.Cast(Of ItemModel).SelectMany(Function(i) i.WithDescendants())
    End Function

    ''' <summary>
    ''' PropertyGroup values of the project file, from the groups whose condition fits.
    ''' </summary>
    Private Function ReadProperties(fits As Func(Of String, Boolean)) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each group In _document.Root.Elements().Where(Function(e) e.Name.LocalName = "PropertyGroup" AndAlso fits(CStr(e.Attribute("Condition")) & ""))
            For Each element In group.Elements()
                values(element.Name.LocalName) = element.Value
            Next
        Next
        Return values
    End Function

    ''' <summary>
    ''' Files a project file lists, and, for an SDK-style project, the source files in its folder.
    ''' </summary>
    Private Function ProjectFiles() As IEnumerable(Of String)
        Dim listed = _document.Root.Elements().Where(Function(e) e.Name.LocalName = "ItemGroup").Elements().
            Where(Function(e) e.Attribute("Include") IsNot Nothing AndAlso {"Compile", "Content", "None", "EmbeddedResource", "Page", "Resource"}.Contains(e.Name.LocalName)).
            SelectMany(Function(e) Expand(CStr(e.Attribute("Include"))))
        If _document.Root.Attribute("Sdk") Is Nothing Then Return listed.ToList()
        Return SourceFiles().Concat(listed).ToList()
    End Function

    Private Function Expand(include As String) As IEnumerable(Of String)
        Dim relative = include.Replace("\"c, IO.Path.DirectorySeparatorChar)
        If Not relative.Contains("*") Then Return {IO.Path.GetFullPath(IO.Path.Combine(Folder, relative))}
        Dim directoryPart = IO.Path.GetDirectoryName(relative).Replace("**", "").TrimEnd(IO.Path.DirectorySeparatorChar)
        Dim searchRoot = IO.Path.Combine(Folder, directoryPart)
        If Not Directory.Exists(searchRoot) Then Return {}
        Return Directory.GetFiles(searchRoot, IO.Path.GetFileName(relative), If(relative.Contains("**"), SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
    End Function

    Private Function SourceFiles() As IEnumerable(Of String)
        Return Directory.GetFiles(Folder, "*.*", SearchOption.AllDirectories).
            Where(Function(f) (f.EndsWith(".vb", StringComparison.OrdinalIgnoreCase) OrElse f.EndsWith(".cs", StringComparison.OrdinalIgnoreCase)) AndAlso
                              Not SolutionModel.IsBuildOutput(f.Substring(Folder.Length)))
    End Function

    ''' <summary>
    ''' A file becomes an item under the folder items of its relative path, or under the item it
    ''' depends on when the project file says so.
    ''' </summary>
    Private Sub AddItem(path As String)
        ' A file outside the project's folder is linked at the project's top.
        Dim inside = path.StartsWith(Folder & IO.Path.DirectorySeparatorChar)
        Dim parts = If(inside, path.Substring(Folder.Length + 1).Split(IO.Path.DirectorySeparatorChar), {IO.Path.GetFileName(path)})
        Dim items = ProjectItems
        Dim itemFolder = Folder
        For Each part In parts.Take(parts.Length - 1)
            itemFolder = IO.Path.Combine(itemFolder, part)
            Dim folderItem = items.List.Cast(Of ItemModel).FirstOrDefault(Function(i) i.IsFolder AndAlso i.Name = part)
            If folderItem Is Nothing Then
                folderItem = New ItemModel(Me, items, itemFolder, True)
                items.List.Add(folderItem)
            End If
            items = folderItem.ProjectItems
        Next
        Dim dependsOn = _document.Root.Descendants().FirstOrDefault(
            Function(e) e.Attribute("Include") IsNot Nothing AndAlso
                        IO.Path.GetFullPath(IO.Path.Combine(Folder, CStr(e.Attribute("Include")).Replace("\"c, IO.Path.DirectorySeparatorChar))) = path)?.
            Elements().FirstOrDefault(Function(e) e.Name.LocalName = "DependentUpon")?.Value
        Dim parentItem = If(dependsOn Is Nothing, Nothing, items.List.Cast(Of ItemModel).FirstOrDefault(Function(i) i.Name = IO.Path.GetFileName(dependsOn)))
        If parentItem IsNot Nothing Then items = parentItem.ProjectItems
        items.List.Add(New ItemModel(Me, items, path, False))
    End Sub
End Class

''' <summary>
''' A file or folder of a project.
''' </summary>
Public Class ItemModel
    Inherits Played

    Public ReadOnly Property ContainingProject As ProjectModel
    Public ReadOnly Property Collection As Items
    Public ReadOnly Property Path As String
    Public ReadOnly Property IsFolder As Boolean
    Public ReadOnly Property ProjectItems As Items
    Private _codeModel As FileCodeModelModel
    Private _text As DocumentModel

    Public Sub New(project As ProjectModel, collection As Items, path As String, isFolder As Boolean)
        MyBase.New(GetType(ProjectItem))
        ContainingProject = project
        Me.Collection = collection
        Me.Path = path
        Me.IsFolder = isFolder
        ProjectItems = New Items(Me, Function(i) DirectCast(i, ItemModel).Name, GetType(ProjectItems))
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return IO.Path.GetFileName(Path)
        End Get
    End Property

    Public ReadOnly Property Kind As String
        Get
            Return If(IsFolder, EnvDTE.Constants.vsProjectItemKindPhysicalFolder, EnvDTE.Constants.vsProjectItemKindPhysicalFile)
        End Get
    End Property

    Public ReadOnly Property DTE As Dte
        Get
            Return ContainingProject.DTE
        End Get
    End Property

    Public ReadOnly Property FileCount As Short
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' An item has one file; a folder's name ends with a separator.
    ''' </summary>
    Public ReadOnly Property FileNames(index As Short) As String
        Get
            Return If(IsFolder, Path & IO.Path.DirectorySeparatorChar, Path)
        End Get
    End Property

    Public ReadOnly Property SubProject As ProjectModel
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The code model of a Visual Basic or C# file, parsed when first asked for.
    ''' </summary>
    Public ReadOnly Property FileCodeModel As FileCodeModelModel
        Get
            If _codeModel Is Nothing AndAlso FileCodeModelModel.Parses(Path) Then _codeModel = New FileCodeModelModel(Me)
            Return _codeModel
        End Get
    End Property

    ''' <summary>
    ''' The item's text as a document, read when first needed; it is open once Open is called.
    ''' </summary>
    Public ReadOnly Property Text As DocumentModel
        Get
            If _text Is Nothing Then _text = New DocumentModel(Me)
            Return _text
        End Get
    End Property

    Public ReadOnly Property Document As DocumentModel
        Get
            Return If(_text IsNot Nothing AndAlso DTE.OpenDocuments.Contains(_text), _text, Nothing)
        End Get
    End Property

    Public Function IsOpen(viewKind As String) As Boolean
        Return Document IsNot Nothing
    End Function

    Public Function Open(viewKind As String) As WindowModel
        If IsFolder Then Throw New InvalidOperationException(Name & " is a folder.")
        DTE.OpenDocument(Text)
        Return Text.Window
    End Function

    Public Function WithDescendants() As IEnumerable(Of ItemModel)
        Return {Me}.Concat(ProjectItems.List.Cast(Of ItemModel).SelectMany(Function(i) i.WithDescendants()))
    End Function
End Class

Public Class ConfigurationManagerModel
    Inherits Played

    Public ReadOnly Property ActiveConfiguration As ConfigurationModel

    Public Sub New(project As ProjectModel, values As Dictionary(Of String, String))
        MyBase.New(GetType(ConfigurationManager))
        If Not values.ContainsKey("OutputPath") Then values("OutputPath") = IO.Path.Combine("bin", "Debug") & IO.Path.DirectorySeparatorChar
        If Not values.ContainsKey("DefineConstants") Then values("DefineConstants") = ""
        ActiveConfiguration = New ConfigurationModel(PropertyModel.Collection(Me, values.Select(Function(v) New PropertyModel(v.Key, v.Value))))
    End Sub
End Class

''' <summary>
''' The Debug configuration, with the properties of the project file's unconditional and Debug
''' groups.
''' </summary>
Public Class ConfigurationModel
    Inherits Played

    Public ReadOnly Property Properties As Items

    Public Sub New(properties As Items)
        MyBase.New(GetType(Configuration))
        Me.Properties = properties
    End Sub

    Public ReadOnly Property ConfigurationName As String
        Get
            Return "Debug"
        End Get
    End Property
End Class

''' <summary>
''' VSLangProj's view of a project: its references, read from the project file.
''' </summary>
Public Class VSProjectModel
    Inherits Played

    Public ReadOnly Property Project As ProjectModel
    Public ReadOnly Property References As Items

    Public Sub New(project As ProjectModel, document As XDocument)
        MyBase.New(GetType(VSLangProj.VSProject))
        Me.Project = project
        References = New Items(Me, Function(r) DirectCast(r, ReferenceModel).Name, GetType(VSLangProj.References))
        For Each element In document.Root.Descendants().Where(Function(e) e.Attribute("Include") IsNot Nothing)
            Select Case element.Name.LocalName
                Case "Reference", "ProjectReference", "COMReference"
                    References.List.Add(New ReferenceModel(project, element))
            End Select
        Next
    End Sub
End Class

Public Class ReferenceModel
    Inherits Played

    Public ReadOnly Property Name As String
    Public ReadOnly Property Path As String = ""
    Public ReadOnly Property [Type] As VSLangProj.prjReferenceType
    Private ReadOnly _version As New Version(0, 0, 0, 0)

    Public Sub New(project As ProjectModel, element As XElement)
        MyBase.New(GetType(VSLangProj.Reference))
        Dim include = CStr(element.Attribute("Include"))
        Dim metadata = Function(name As String) element.Elements().FirstOrDefault(Function(e) e.Name.LocalName = name)?.Value
        Dim local = Function(relative As String) IO.Path.GetFullPath(IO.Path.Combine(project.Folder, relative.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Select Case element.Name.LocalName
            Case "COMReference"
                Type = VSLangProj.prjReferenceType.prjReferenceTypeActiveX
                Name = include
                _version = New Version(CInt(Val(metadata("VersionMajor"))), CInt(Val(metadata("VersionMinor"))), 0, 0)
            Case "ProjectReference"
                ' The referenced project's assembly, once it is built.
                Type = VSLangProj.prjReferenceType.prjReferenceTypeAssembly
                Dim referenced = local(include)
                Name = If(File.Exists(referenced), XDocument.Load(referenced).Root.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "AssemblyName")?.Value, Nothing)
                If String.IsNullOrEmpty(Name) Then Name = IO.Path.GetFileNameWithoutExtension(include)
                Dim output = IO.Path.Combine(IO.Path.GetDirectoryName(referenced), "bin")
                Path = If(Directory.Exists(output), Directory.GetFiles(output, Name & ".dll", SearchOption.AllDirectories).FirstOrDefault(), Nothing)
                If Path Is Nothing Then Path = "" Else _version = Reflection.AssemblyName.GetAssemblyName(Path).Version
            Case Else
                Type = VSLangProj.prjReferenceType.prjReferenceTypeAssembly
                Dim assemblyName As New Reflection.AssemblyName(include)
                Name = assemblyName.Name
                If assemblyName.Version IsNot Nothing Then _version = assemblyName.Version
                Dim framework = IO.Path.Combine(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), Name & ".dll")
                If metadata("HintPath") IsNot Nothing Then
                    Path = local(metadata("HintPath"))
                ElseIf File.Exists(framework) Then
                    Path = framework
                End If
                If assemblyName.Version Is Nothing AndAlso File.Exists(Path) Then _version = Reflection.AssemblyName.GetAssemblyName(Path).Version
        End Select
    End Sub

    Public ReadOnly Property MajorVersion As Integer
        Get
            Return _version.Major
        End Get
    End Property

    Public ReadOnly Property MinorVersion As Integer
        Get
            Return _version.Minor
        End Get
    End Property

    Public ReadOnly Property BuildNumber As Integer
        Get
            Return Math.Max(_version.Build, 0)
        End Get
    End Property

    Public ReadOnly Property RevisionNumber As Integer
        Get
            Return Math.Max(_version.Revision, 0)
        End Get
    End Property
End Class
