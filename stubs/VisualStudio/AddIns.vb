' Stands in for Visual Studio's add-in manager (EnvDTE AddIn): reads the .AddIn files that the
' add-in's installer action copies into the common application data folders, loads the assembly
' and class that each names, and connects and disconnects the add-in object (IDTExtensibility2).
Imports System.Xml.Linq
Imports Extensibility

''' <summary>
''' An add-in as its .AddIn file describes it; Object is the add-in's own object while it is
''' connected.
''' </summary>
Public Class AddInModel
    Inherits Played

    Public ReadOnly Property ProgID As String
    Public ReadOnly Property Name As String
    Public ReadOnly Property Description As String
    Public ReadOnly Property AssemblyPath As String
    Public ReadOnly Property LoadAtStartup As Boolean
    Public ReadOnly Property CommandPreload As Boolean
    Public Property [Object] As Object

    ''' <summary>
    ''' The folders that the installer action (clsCustomInstallAction) copies the .AddIn file to.
    ''' </summary>
    Public Shared Function Folders() As String()
        Dim common = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        Return {"2005", "2008", "2010"}.Select(Function(v) IO.Path.Combine(common, "VSNETcodePrint", "VSNETcodePrint" & v, "VSNETcodePrint" & v)).ToArray()
    End Function

    ''' <summary>
    ''' The add-ins of the .AddIn files in those folders, each class once.
    ''' </summary>
    Public Shared Function Installed() As List(Of AddInModel)
        Return Folders().Where(AddressOf Directory.Exists).
            SelectMany(Function(folder) Directory.GetFiles(folder, "*.AddIn")).
            Select(Function(file) Read(file)).Where(Function(a) a IsNot Nothing).
            GroupBy(Function(a) a.ProgID).Select(Function(g) g.First()).ToList()
    End Function

    ''' <summary>
    ''' Extensibility/Addin: the assembly (Assembly, or AddinFileName as the installer writes
    ''' it), FullClassName, FriendlyName, Description, LoadBehavior (1: load at start) and
    ''' CommandPreload (1: let the add-in set up its commands first).
    ''' </summary>
    Public Shared Function Read(file As String) As AddInModel
        Dim addIn = XDocument.Load(file).Root.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "Addin")
        If addIn Is Nothing Then Return Nothing
        Dim value = Function(name As String) addIn.Elements().FirstOrDefault(Function(e) e.Name.LocalName = name)?.Value.Trim()
        Dim assembly = If(value("Assembly"), value("AddinFileName"))
        If assembly Is Nothing OrElse value("FullClassName") Is Nothing Then Return Nothing
        assembly = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(file), assembly.Replace("\"c, IO.Path.DirectorySeparatorChar)))
        Return New AddInModel(value("FullClassName"), If(value("FriendlyName"), value("FullClassName")), If(value("Description"), ""), assembly,
                              (CInt(Val(value("LoadBehavior"))) And 1) <> 0, Val(value("CommandPreload")) = 1)
    End Function

    Public Sub New(progId As String, name As String, description As String, assemblyPath As String, loadAtStartup As Boolean, commandPreload As Boolean)
        MyBase.New(GetType(AddIn))
        Me.ProgID = progId
        Me.Name = name
        Me.Description = description
        Me.AssemblyPath = assemblyPath
        Me.LoadAtStartup = loadAtStartup
        Me.CommandPreload = commandPreload
    End Sub

    Public ReadOnly Property Connected As Boolean
        Get
            Return [Object] IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Loads the add-in's class and calls its OnConnection.
    ''' </summary>
    Public Sub Connect(dte As Dte, mode As ext_ConnectMode)
        RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf FromAddInFolder
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf FromAddInFolder
        Dim instance = TryCast(Reflection.Assembly.LoadFrom(AssemblyPath).CreateInstance(ProgID), IDTExtensibility2)
        If instance Is Nothing Then Throw New TypeLoadException(ProgID & " in " & AssemblyPath & " is no add-in class.")
        [Object] = instance
        If Not dte.LoadedAddIns.Contains(Me) Then dte.LoadedAddIns.Add(Me)
        Dim custom As Array = New Object() {}
        Try
            instance.OnConnection(dte.Proxy(), mode, Proxy(), custom)
        Catch
            [Object] = Nothing
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' An assembly that the add-in's code names by identity (its resource reader, say) is looked
    ''' for beside the add-in, as Visual Studio probes an add-in's folder.
    ''' </summary>
    Private Function FromAddInFolder(sender As Object, e As ResolveEventArgs) As Reflection.Assembly
        Dim file = IO.Path.Combine(IO.Path.GetDirectoryName(AssemblyPath), New Reflection.AssemblyName(e.Name).Name & ".dll")
        Return If(IO.File.Exists(file), Reflection.Assembly.LoadFrom(file), Nothing)
    End Function

    Public Sub Disconnect(mode As ext_DisconnectMode)
        If Not Connected Then Return
        Dim custom As Array = New Object() {}
        DirectCast([Object], IDTExtensibility2).OnDisconnection(mode, custom)
        [Object] = Nothing
    End Sub

    ''' <summary>
    ''' Loads the installed add-ins as Visual Studio starts them: those that preload commands
    ''' once to set up their commands, then those that load at start, which are told when the
    ''' start is complete. A failing add-in is reported and left out.
    ''' </summary>
    Public Shared Sub StartAll(dte As Dte, report As Action(Of String))
        For Each addIn In Installed()
            Try
                If addIn.CommandPreload Then
                    addIn.Connect(dte, ext_ConnectMode.ext_cm_UISetup)
                    addIn.Disconnect(ext_DisconnectMode.ext_dm_UISetupComplete)
                End If
                If addIn.LoadAtStartup Then addIn.Connect(dte, ext_ConnectMode.ext_cm_Startup)
                If Not dte.LoadedAddIns.Contains(addIn) Then dte.LoadedAddIns.Add(addIn)
            Catch ex As Exception
                report(addIn.ProgID & ": " & ex.ToString())
            End Try
        Next
        For Each addIn In dte.LoadedAddIns.Where(Function(a) a.Connected)
            Dim custom As Array = New Object() {}
            DirectCast(addIn.Object, IDTExtensibility2).OnStartupComplete(custom)
        Next
    End Sub

    ''' <summary>
    ''' The host is closing: each connected add-in hears of the shutdown, then is disconnected.
    ''' </summary>
    Public Shared Sub ShutDownAll(dte As Dte)
        For Each addIn In dte.LoadedAddIns.Where(Function(a) a.Connected)
            Dim custom As Array = New Object() {}
            DirectCast(addIn.Object, IDTExtensibility2).OnBeginShutdown(custom)
            addIn.Disconnect(ext_DisconnectMode.ext_dm_HostShutdown)
        Next
    End Sub
End Class
