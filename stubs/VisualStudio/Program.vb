' Stands in for Visual Studio's start (devenv): opens a folder, .sln or project file as the
' solution, sets up what a user would before choosing a command (the active document, its caret
' line or selected lines, the items selected in Solution Explorer), loads the installed add-ins and
' shows the main window.
Imports Extensibility

Namespace Global.VisualStudio
    Public Module Program
        Private Const Usage As String =
            "VisualStudio [FOLDER|FILE.sln|FILE.vbproj|FILE.csproj] [--doc FILE] [--line N] [--select FIRST-LAST] [--item PATH]... [--exec COMMAND] [--commands]"

        <STAThread>
        Public Function Main(args As String()) As Integer
            Dim path = ".", document As String = Nothing, line = 0, selection As String = Nothing, command As String = Nothing, listCommands = False
            Dim selectedItems As New List(Of String)
            Dim i = 0
            While i < args.Length
                Dim value = Function() As String
                                i += 1
                                If i >= args.Length Then Throw New ArgumentException(args(i - 1) & " needs a value.")
                                Return args(i)
                            End Function
                Select Case args(i)
                    Case "--doc" : document = value()
                    Case "--line" : line = CInt(value())
                    Case "--select" : selection = value()
                    Case "--item" : selectedItems.Add(value())
                    Case "--exec" : command = value()
                    Case "--commands" : listCommands = True
                    Case "-h", "--help"
                        Console.WriteLine(Usage)
                        Return 0
                    Case Else : path = args(i)
                End Select
                i += 1
            End While

            Application.EnableVisualStyles()
            Dim dte As New Dte(path)
            If document IsNot Nothing Then
                Dim item = If(dte.FindItem(IO.Path.Combine(dte.Solution.Folder, document)), dte.FindItem(document))
                If item Is Nothing Then Throw New ArgumentException(document & " is not an item of " & dte.Solution.Name & ".")
                item.Open(EnvDTE.Constants.vsViewKindTextView)
                If line > 0 Then item.Text.Selection.Place(line)
                If selection IsNot Nothing Then
                    Dim bounds = selection.Split("-"c)
                    item.Text.Selection.SelectLines(CInt(bounds(0)), CInt(bounds(bounds.Length - 1)))
                End If
            End If
            For Each name In selectedItems
                Dim found As Played = If(dte.FindItem(IO.Path.Combine(dte.Solution.Folder, name)), DirectCast(dte.Solution.Projects.List.FirstOrDefault(Function(p) DirectCast(p, ProjectModel).Name = name), Played))
                If found Is Nothing Then Throw New ArgumentException(name & " is neither an item nor a project of " & dte.Solution.Name & ".")
                dte.ExplorerSelection.Add(found)
                dte.ExplorerActive = True
            Next

            Dim window As New MainForm(dte) With {.CommandAtStart = command}
            AddInModel.StartAll(dte, AddressOf window.Report)
            If listCommands Then
                For Each registered In dte.Commands.List.Cast(Of CommandModel)
                    Console.WriteLine(registered.Name)
                Next
                AddInModel.ShutDownAll(dte)
                Return 0
            End If
            Application.Run(window)
            Return 0
        End Function
    End Module
End Namespace
