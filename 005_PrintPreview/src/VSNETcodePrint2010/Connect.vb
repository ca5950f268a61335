' Connects a print-preview add-in to the Visual Studio automation host and stores the host and
' add-in objects in shared CodeExtractor fields. In UI setup mode OnConnection registers named
' commands on a Tools submenu and a toolbar. In every other mode it loads settings and messages,
' checks the licence and fills an element-kind combo box. Exec passes each command name to
' executeCommand, which splits the name, sets the selected element kind and either prints a
' solution, project or document scope through ProjectItemPrinter or opens a window. Host
' code-model, project-item and solution events rebuild the ExportForm tree when it is open.
' OnDisconnection and Dispose remove the controls and release forms and shared objects. Option
' Compare Text makes the string comparisons and Select Case matching in this file
' case-insensitive.
Option Compare Text

Imports Extensibility
Imports EnvDTE
Imports EnvDTE80
Imports Microsoft.VisualStudio.CommandBars
Imports PrintPreview

Namespace VSNETcodePrint2010
Partial Public Class Connect
    Implements IDTExtensibility2
    Implements IDTCommandTarget
    Implements IDisposable

    ''' <summary>
    ''' Holds a hub only while RaiseValidation runs; its Progress and Finished handlers write
    ''' statusMessage and licenseStatus.
    ''' </summary>
    Private WithEvents licenseEvents As EventHub
    Private WithEvents applicationObject As EnvDTE80.DTE2
    ''' <summary>
    ''' Code-model events from the host, assigned in OnConnection; each of the three handlers
    ''' rebuilds the open export tree.
    ''' </summary>
    Private WithEvents objEvents As EnvDTE80.CodeModelEvents
    ''' <summary>
    ''' Project-item events whose add, remove and rename handlers rebuild the export tree.
    ''' </summary>
    Private WithEvents pItemsEvents As EnvDTE.ProjectItemsEvents
    ''' <summary>
    ''' Solution events for opening, closing, project removal and project rename, all of which
    ''' refresh or close the export form.
    ''' </summary>
    Private WithEvents sEvents As EnvDTE.SolutionEvents
    Private WithEvents s1Events As EnvDTE.ProjectItemsEvents
    Private WithEvents reportsPrjItemsEvents As EnvDTE.ProjectItemsEvents
    Private WithEvents compPrjItemsEvents As EnvDTE.ProjectItemsEvents
    Private WithEvents componentsPrjItemsEvents As EnvDTE.ProjectItemsEvents

    ''' <summary>
    ''' Toolbar combo box of element kinds; its Change handler sets the selected kind, and
    ''' executeCommand reads its Text for the toolbar scope commands.
    ''' </summary>
    Private WithEvents highlightCombo As Microsoft.VisualStudio.CommandBars.CommandBarComboBox

    Private fnAddIn As AddIn

    ''' <summary>
    ''' The combo box control as added to the toolbar, kept so RemoveControls can delete it.
    ''' </summary>
    Private highlightBtn As CommandBarControl
    Private threadsafeLines(50, 4) As String
    Private highLightSep As CommandBarControl

    ''' <summary>
    ''' Reset to None at the start of ValidateLicense and set by the Finished handler while
    ''' RaiseValidation runs; ValidateLicense returns it only when the key's version matches.
    ''' </summary>
    Private licenseStatus As CodeExtractor.ConnectStatus
    ''' <summary>
    ''' Last progress text reported by the licence hub; ValidateLicense resets it before raising
    ''' validation.
    ''' </summary>
    Private statusMessage As String
    Private btnSearchVar As Microsoft.VisualStudio.CommandBars.CommandBarButton
    ''' <summary>
    ''' Export form created on first use by createTransparent; while it is Nothing the host event
    ''' handlers skip the rebuild.
    ''' </summary>
    Private controlTransparent As ExportForm
    Private highlightPopup As Microsoft.VisualStudio.CommandBars.CommandBarPopup = Nothing
    ''' <summary>
    ''' Guards Dispose(Boolean) so a second call releases nothing.
    ''' </summary>
    Private disposed As Boolean

    '''<summary>Implements the constructor for the Add-in object. Place your initialization code within this method.</summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the host command named ProgID plus a cached text plus commandName, creating it only
    ''' when the lookup fails. If creation throws, the error is shown and Nothing is returned.
    ''' </summary>
    Private Function AddCommand(ByVal commandName As String, ByVal buttonText As String, ByVal tooltip As String, ByVal bitmapId As Integer) As Command
        Dim cmd As Object = Nothing
        Try
            CodeExtractor.Logger.Initialize(Tokenizer.ReadTableString(8, 8850529, buttonText, 1), OutlinePrinter.DecodeString(8, commandName, 2027932976), ResourceLookup.GetText(Nothing, Nothing, 1348464051, 7))
            Try
                CodeExtractor.Logger.WriteLogFile(TokenParser.DecodeCachedString(2, 667825713, Nothing) & CodeExtractor.AddInHost.ProgID & CodeTreeForm.ReadCachedText(2, 1926742159, ChrW(&H8C)) & commandName & OutlinePrinter.DecodeString(3, commandName, 2027932109))
                ' Commands.Item throws for an unknown name, so the catch below leaves cmd as
                ' Nothing and control falls through to the creation branch.
                cmd = CodeExtractor.HostInstance.Commands.Item(CodeExtractor.AddInHost.ProgID & CodeTreeForm.ReadCachedText(3, 1926742158, ChrW(&HAA)) & commandName, -1)
            Catch ex As Exception
                CodeExtractor.Logger.WriteLogFile(CodeExtractor.AddInHost.ProgID & CodeTreeForm.ReadCachedText(4, 1926742153, "g"c) & commandName & CodeTreeForm.ReadCachedText(0, 1926742808, "s"c))
            End Try

            ' TypeOf is False for Nothing as well, so a failed lookup and a lookup that yields a
            ' non-Command object both lead to creation.
            If TypeOf cmd Is Command Then
                CodeExtractor.Logger.WriteLogFile(CodeExtractor.AddInHost.ProgID & CodeTreeForm.ReadCachedText(7, 1926742154, ChrW(&H1B)) & commandName & SourceCodeRenderer.LookupString(1345252810, 13L, 8))
            Else
                CodeExtractor.Logger.WriteLogFile(PreviewPresenter.LookupString(1270820931, 2, ChrW(1)) & commandName & ResourceLookup.GetText(Nothing, Nothing, 1348464207, 1) & buttonText & OutlinePrinter.DecodeString(0, commandName, 2027932110))
                ' When bitmapId is 0 both branches pass the same arguments, so the bitmap passed
                ' is always bitmapId. The last argument creates the command with its invisible
                ' flag, and QueryStatus later reports it as enabled.
                If bitmapId <> 0 Then
                    cmd = CodeExtractor.HostInstance.Commands.AddNamedCommand(CodeExtractor.AddInHost, commandName, buttonText, tooltip, True, bitmapId, Nothing, CType(vsCommandStatus.vsCommandStatusInvisible, Integer))
                Else
                    cmd = CodeExtractor.HostInstance.Commands.AddNamedCommand(CodeExtractor.AddInHost, commandName, buttonText, tooltip, True, 0, Nothing, CType(vsCommandStatus.vsCommandStatusInvisible, Integer))
                End If
            End If
        Catch ex As Exception
            CodeExtractor.ShowError(ex, CodeExtractor.Logger.GetMessage())
        End Try
        ' CType of Nothing yields Nothing, which callers receive when creation failed.
        Return CType(cmd, Command)
    End Function

    ''' <summary>
    ''' Appends a popup control to the end of parent's controls and sets its caption; the error is
    ''' shown and Nothing returned on failure.
    ''' </summary>
    Private Function AddPopup(ByVal parent As Microsoft.VisualStudio.CommandBars.CommandBarPopup, ByVal popupName As String, ByVal caption As String) As Microsoft.VisualStudio.CommandBars.CommandBarPopup
        Dim popup As CommandBarControl = Nothing
        Try
            CodeExtractor.Logger.Initialize(Tokenizer.ReadTableString(6, 8850534, Nothing, 6), StringDecryptor.LookupString(3, GetType(OptionDictionary.Entry), 272578439), ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8))
            popup = CType(parent.Controls.Add(MsoControlType.msoControlPopup), Microsoft.VisualStudio.CommandBars.CommandBarPopup)
            CType(popup, Microsoft.VisualStudio.CommandBars.CommandBarPopup).Caption = caption
        Catch ex As Exception
            CodeExtractor.ShowError(ex, CodeExtractor.Logger.GetMessage())
        End Try
        Return TryCast(popup, Microsoft.VisualStudio.CommandBars.CommandBarPopup)
    End Function

    ''' <summary>
    ''' NoInlining and NoOptimization keep this method as its own unoptimized frame at run time.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
    Private Function ValidateLicense(ByVal userName As String, ByVal licenseKey As String) As CodeExtractor.ConnectStatus
        Dim isListed As Boolean
        Dim keys As String()
        Dim nameChars As Char()
        Dim listedChars As Char()
        Dim keyParts As String()
        Dim versionPart As String
        Dim major As Integer
        Dim minor As Integer

        ' Both fields are reset before validation, so a status from an earlier call cannot leak
        ' into this one.
        licenseStatus = CodeExtractor.ConnectStatus.None
        statusMessage = ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8)

        ' Must come before the checks below, because licenseStatus is only set by the Finished
        ' handler during this call.
        RaiseValidation(userName, licenseKey)
        isListed = False
        keys = CodeExtractor.GetDefaultFolders()
        nameChars = userName.ToCharArray()
        ' Each entry from GetDefaultFolders is decrypted and compared character by character with
        ' userName, using ordinal Char equality rather than Option Compare Text.
        For i As Integer = 0 To keys.Length - 1
            ' A listed entry that does not decrypt lists no one.
            Try
                listedChars = StringDecryptor.DecryptAes(keys(i), CodeExtractor.KeyBytes, CodeExtractor.FooterText, CodeExtractor.HeaderText).ToCharArray()
            Catch ex As Exception
                Continue For
            End Try
            ' Comparing lengths first keeps nameChars(j) within bounds in the loop below.
            If listedChars.Length = userName.Length Then
                isListed = True
                For j As Integer = 0 To listedChars.Length - 1
                    If nameChars(j) <> listedChars(j) Then
                        isListed = False
                        Exit For
                    End If
                Next
            End If
        Next

        ' A listed user name yields None whatever the key holds.
        If isListed Then
            Return CodeExtractor.ConnectStatus.None
        End If
        ' A Nothing key yields None. An empty key splits into a single part and so fails the
        ' five-part check.
        If licenseKey Is Nothing Then
            Return CodeExtractor.ConnectStatus.None
        End If

        ' The key must have exactly five dash-separated parts, and only the third part is read;
        ' for example "AAAA-BBBB-0810-CCCC-DDDD" gives the part "0810".
        keyParts = licenseKey.Split(New Char() {"-"c})
        If keyParts.Length <> 5 Then
            Return CodeExtractor.ConnectStatus.None
        End If

        versionPart = keyParts(2)
        ' The third part must be exactly four characters: two hex digits for the major version and
        ' two for the minor.
        If versionPart.Length <> 4 Then
            Return CodeExtractor.ConnectStatus.None
        End If

        ' Each pair is parsed as hex and divided by 8. "08" gives 8/8 = 1 and "10" gives 16/8 = 2,
        ' so "0810" means version 1.2. CInt rounds halves to even, so "0C" gives 12/8 = 1.5, which
        ' becomes 2. Non-hex digits make Integer.Parse throw out of this method.
        major = CInt(Integer.Parse(versionPart.Substring(0, 2), System.Globalization.NumberStyles.HexNumber) / 8)
        minor = CInt(Integer.Parse(versionPart.Substring(2), System.Globalization.NumberStyles.HexNumber) / 8)
        ' And evaluates both comparisons; the hub's status is returned only when both match the
        ' running assembly's major and minor version.
        If major = My.Application.Info.Version.Major And minor = My.Application.Info.Version.Minor Then
            Return licenseStatus
        End If
        Return CodeExtractor.ConnectStatus.None
    End Function

    ''' <summary>
    ''' Prefixes a cached text to the first dash-separated segment of the code, converts the result
    ''' to Long and searches CodeExtractor.ColorIndexes for it. Sets status to Activated on a match
    ''' and to Rejected otherwise, and returns whether a match was found.
    ''' </summary>
    Private Function CheckActivation(ByVal userName As String, ByVal activationCode As String, ByRef status As CodeExtractor.ConnectStatus) As Boolean
        Dim reader As New ConfigReader()
        Dim isValid As Boolean = False
        Dim isParsed As Boolean = False
        Dim codeParts As String()
        Dim code As Long

        Try
            ' A Nothing code or a segment that is not numeric throws here. The empty catch leaves
            ' isParsed False, which gives Rejected.
            codeParts = activationCode.Split(New Char() {"-"c})
            code = CLng(CodeTreeForm.ReadCachedText(6, 1926742080, ChrW(&HDE)) & codeParts(0))
            isParsed = True
        Catch ex As Exception
        End Try

        If isParsed Then
            ' Linear search that stops at the first equal entry.
            For i As Integer = 0 To CodeExtractor.ColorIndexes.Length - 1
                If code = CodeExtractor.ColorIndexes(i) Then
                    isValid = True
                    Exit For
                End If
            Next
        End If

        If isValid Then
            status = CodeExtractor.ConnectStatus.Activated
        Else
            status = CodeExtractor.ConnectStatus.Rejected
        End If
        Return isValid
    End Function

    ''' <summary>
    ''' Assigning the new hub to the WithEvents field attaches the Progress, Started and Finished
    ''' handlers of this class. Clearing the field afterwards detaches them, so later events from
    ''' that hub reach none of them.
    ''' </summary>
    Private Sub RaiseValidation(ByVal userName As String, ByVal licenseKey As String)
        licenseEvents = New EventHub()
        licenseEvents.RaiseHandlers(userName, licenseKey)
        licenseEvents = Nothing
    End Sub

    ''' <summary>
    ''' Sets CodeExtractor.HasWarnings from the stored user name, licence key and activation code.
    ''' It is cleared first and set to True only on the Registered and Activated paths below.
    ''' </summary>
    Private Sub CheckLicense()
        Dim userName As String
        Dim licenseKey As String
        Dim activationCode As String
        Dim activationStatus As CodeExtractor.ConnectStatus
        Dim status As CodeExtractor.ConnectStatus

        CodeExtractor.HasWarnings = False
        userName = PageBuilder.NormalizeText(CodeExtractor.ConnectContext.ResourceKeys.UserName, 274, 278)
        licenseKey = PageBuilder.NormalizeText(CodeExtractor.ConnectContext.ResourceKeys.LicenseKey, 469, 465)
        activationCode = PageBuilder.NormalizeText(CodeExtractor.ConnectContext.ResourceKeys.ActivationCode, 419, 423)

        ' A key equal to this cached text skips validation entirely and leaves HasWarnings False.
        If licenseKey <> ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4) Then
            status = ValidateLicense(userName, licenseKey)
            Select Case status
                Case CodeExtractor.ConnectStatus.Registered
                    ' Or evaluates all three MatchText calls; HasWarnings becomes True if the host
                    ' version matches any of the three texts.
                    If TraceLogger2.MatchText(CodeExtractor.HostInstance.Version, ResourceLookup.GetText(Nothing, Nothing, 1348463792, 3), 798, 882) Or TraceLogger2.MatchText(CodeExtractor.HostInstance.Version, TokenParser.DecodeCachedString(0, 667824232, Nothing), 261, 361) Or TraceLogger2.MatchText(CodeExtractor.HostInstance.Version, ResourceLookup.GetText(Nothing, Nothing, 1348463628, 6), 92, 48) Then
                        CodeExtractor.HasWarnings = True
                    Else
                        CodeExtractor.HasWarnings = False
                    End If
                ' An Activated status also needs an activation code different from the cached text
                ' and accepted by CheckActivation before HasWarnings turns True.
                Case CodeExtractor.ConnectStatus.Activated
                    If activationCode <> ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0) Then
                        ' Trim strips surrounding spaces before CheckActivation splits the code on
                        ' dashes.
                        If CheckActivation(userName, Trim(activationCode), activationStatus) Then
                            CodeExtractor.HasWarnings = True
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Keeps the latest progress text from the licence hub.
    ''' </summary>
    Private Sub licenseEvents_Progress(ByRef message As String) Handles licenseEvents.Progress
        statusMessage = message
    End Sub

    ''' <summary>
    ''' The status received here is what ValidateLicense returns when the key's version matches.
    ''' </summary>
    Private Sub licenseEvents_Finish(ByRef status As CodeExtractor.ConnectStatus) Handles licenseEvents.Finished
        licenseStatus = status
    End Sub

    ''' <summary>
    ''' Started is received but changes nothing.
    ''' </summary>
    Private Sub licenseEvents_Start(ByRef value As Short) Handles licenseEvents.Started
    End Sub

    ''' <summary>
    ''' Any code-model addition rebuilds the export tree if the form exists.
    ''' CodeExtractor.ShowDialog is set True even when no form is open.
    ''' </summary>
    Private Sub OnCodeElementAdded(ByVal Element As EnvDTE.CodeElement) Handles objEvents.ElementAdded
        If Not controlTransparent Is Nothing Then
            controlTransparent.RebuildTree()
        End If
        CodeExtractor.ShowDialog = True
    End Sub

    ''' <summary>
    ''' Same response as an addition: rebuild the open tree and set ShowDialog.
    ''' </summary>
    Private Sub OnCodeElementChanged(ByVal Element As EnvDTE.CodeElement, ByVal ChangeKind As EnvDTE80.vsCMChangeKind) Handles objEvents.ElementChanged
        If Not controlTransparent Is Nothing Then
            controlTransparent.RebuildTree()
        End If
        CodeExtractor.ShowDialog = True
    End Sub

    ''' <summary>
    ''' Same response for a deletion.
    ''' </summary>
    Private Sub OnCodeElementDeleted(ByVal parent As Object, ByVal Element As EnvDTE.CodeElement) Handles objEvents.ElementDeleted
        If Not controlTransparent Is Nothing Then
            controlTransparent.RebuildTree()
        End If
        CodeExtractor.ShowDialog = True
    End Sub

    <CLSCompliant(False)> _
    Public Sub Exec(ByVal CmdName As String, ByVal ExecuteOption As vsCommandExecOption, ByRef VariantIn As Object, ByRef VariantOut As Object, ByRef handled As Boolean) Implements IDTCommandTarget.Exec
        Call executeCommand(CmdName)
        handled = True
    End Sub

    ''' <summary>
    ''' Shows AboutDialog modally.
    ''' </summary>
    Private Sub ShowHelp()
        Dim frmHelp As System.Windows.Forms.Form = New AboutDialog()
        frmHelp.ShowDialog()
    End Sub

    ''' <summary>
    ''' Keeps a single ExportForm. The first call creates it and fills its tree; later calls restore
    ''' it from a minimized or maximized state and show it again.
    ''' </summary>
    Private Sub createTransparent()
        If controlTransparent Is Nothing Then
            controlTransparent = New ExportForm
            controlTransparent.RebuildTree()
            controlTransparent.Show()
        Else
            controlTransparent.WindowState = System.Windows.Forms.FormWindowState.Normal
            controlTransparent.Show()
        End If
    End Sub

    ''' <summary>
    ''' Opens the help table of contents through a new MainForm2.
    ''' </summary>
    Private Sub showAbout()
        Dim frmAbout As New MainForm2()
        frmAbout.ShowHelpTopic(System.Windows.Forms.HelpNavigator.TableOfContents, 1)
    End Sub

    ''' <summary>
    ''' Splits a command name built in OnConnection and dispatches it. A name with three parts is a
    ''' menu kind command, and a name with two parts is a toolbar scope command or a window command.
    ''' </summary>
    Private Sub executeCommand(ByVal commandName As String)
        Dim methodName As String = ResourceLookup.GetText(Nothing, Nothing, 1348464053, 1)
        ' Created before the Try so the Finally always disposes it, even for window commands that
        ' never print.
        Dim printer As New ProjectItemPrinter()
        Dim kind As CodeExtractor.ContextKind
        Dim commandPrefix As String
        Dim commandParts As String()

        Try
            CodeExtractor.Logger.Initialize(Tokenizer.ReadTableString(1, 8850535, commandName, 7), PreviewPresenter.LookupString(1270821721, 3, """"c), ResourceLookup.GetText(Nothing, Nothing, 1348464053, 1))

            ' Each command starts from page count 1.
            CodeExtractor.PageCount = 1
            commandPrefix = CodeExtractor.AddInHost.ProgID & CodeTreeForm.ReadCachedText(6, 1926742155, ChrW(2))
            ' ExtractBetween cuts out the text around the prefix, one text is replaced, and the
            ' result is split on the separator OnConnection joins names with, ignoring case. A
            ' name ending in separator, scope, separator, kind gives three parts, with the scope
            ' in index 1 and the kind in index 2.
            commandParts = Split(Replace(CodeExtractor.ExtractBetween(commandName, commandPrefix), TokenParser.DecodeCachedString(6, 667826155, Nothing), ResourceLookup.GetText(Nothing, Nothing, 1348464050, 6), 1, -1, CompareMethod.Text), ResourceLookup.GetText(Nothing, Nothing, 1348462693, 3), -1, CompareMethod.Text)

            If commandParts.Length = 3 Then
                ' If the scope matches none of the three texts, kind keeps its default zero value.
                Select Case commandParts(1)
                    Case CodeTreeForm.ReadCachedText(0, 1926743046, ChrW(&H92))
                        kind = CodeExtractor.ContextKind.Solution
                    Case CodeTreeForm.ReadCachedText(7, 1926743218, ChrW(&H9C))
                        kind = CodeExtractor.ContextKind.Project
                    Case CodeTreeForm.ReadCachedText(5, 1926743413, ChrW(&HD6))
                        kind = CodeExtractor.ContextKind.Document
                End Select
                ' The selected kind is set before printing starts.
                SetCommandKind(commandParts(2))
                printer.RunPrintCommand(kind, Nothing, Nothing)
            ElseIf commandParts.Length = 2 Then
                ' A two-part name holds either a scope or a window text in index 1. Scope commands
                ' take their kind from the combo box's current text.
                Select Case commandParts(1)
                    Case CodeTreeForm.ReadCachedText(2, 1926743044, "4"c)
                        SetCommandKind(highlightCombo.Text)
                        printer.RunPrintCommand(CodeExtractor.ContextKind.Solution, Nothing, Nothing)
                    Case CodeTreeForm.ReadCachedText(3, 1926743222, ChrW(&HA9))
                        SetCommandKind(highlightCombo.Text)
                        printer.RunPrintCommand(CodeExtractor.ContextKind.Project, Nothing, Nothing)
                    Case CodeTreeForm.ReadCachedText(0, 1926743408, ChrW(&H18))
                        SetCommandKind(highlightCombo.Text)
                        printer.RunPrintCommand(CodeExtractor.ContextKind.Document, Nothing, Nothing)
                    Case StringDecryptor.LookupString(6, GetType(Tokenizer.ScanMode), 272578003)
                        Call createTransparent()
                    Case OutlinePrinter.DecodeString(3, Nothing, 2027933474)
                        Call showSettings()
                    Case TokenParser.DecodeCachedString(2, 667825336, Nothing)
                        Call showStartup()
                    Case PreviewPresenter.LookupString(1270821521, 8, ChrW(&H94))
                        Call showAbout()
                    Case SourceCodeRenderer.LookupString(1345253352, 6L, 7)
                        Call ShowHelp()
                End Select
            End If
        Catch ex As Exception
            ' Errors from any branch are reported with methodName, and the printer is still
            ' disposed.
            CodeExtractor.ShowError(ex, methodName)
        Finally
            printer.Dispose()
            printer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds the options form once and caches it in CodeExtractor.Replacer, then shows it modally.
    ''' Later calls skip the building and reuse the same form.
    ''' </summary>
    Private Sub showSettings()
        Dim methodName As String = ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8)
        Dim frmSplash As SplashForm
        Try
            CodeExtractor.Logger.Initialize(Tokenizer.ReadTableString(18, 8850530, Nothing, 2), StringDecryptor.LookupString(1, GetType(CodeExtractor.PageBounds), 272577650), ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0))

            If CodeExtractor.Replacer Is Nothing Then
                ' A splash form stays visible while the options form is built, and its subtitle is
                ' updated between steps.
                frmSplash = New SplashForm()
                frmSplash.Show()
                ' ResetState is called after each build step below.
                CodeExtractor.ResetState()
                frmSplash.SubtitleLabel.Text = StringDecryptor.LookupString(2, GetType(CodeExtractor.ProjectKind), 272577552)

                CodeExtractor.Replacer = New PrintOptionsForm()
                CodeExtractor.Replacer.AdjustTabSize()
                CodeExtractor.ResetState()
                frmSplash.SubtitleLabel.Text = CodeTreeForm.ReadCachedText(2, 1926744003, ChrW(&H9E))

                ' The options form is passed to the message handler before InitializeComponent
                ' runs.
                CodeExtractor.Messages.DisplayMessage(CodeExtractor.ActionKind.Options, CodeExtractor.Replacer, True)
                CodeExtractor.ResetState()
                frmSplash.SubtitleLabel.Text = StringDecryptor.LookupString(5, GetType(CodeExtractor.FontStyleFlag), 272577737)

                CodeExtractor.Replacer.InitializeComponent()
                CodeExtractor.ResetState()
                ' The splash form is disposed only when all build steps succeed.
                frmSplash.Dispose()
            End If
            ' Runs on every call, whether or not the form was just built.
            CodeExtractor.Replacer.ShowDialog()
        Catch ex As Exception
            CodeExtractor.ShowError(ex, methodName)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the Bootstrapper form modally.
    ''' </summary>
    Private Sub showStartup()
        Dim frmStartup As System.Windows.Forms.Form = New Bootstrapper()
        frmStartup.ShowDialog()
    End Sub

    ''' <summary>
    ''' Before the solution closes, the open export form is rebuilt and then closed. The field keeps
    ''' its reference to the form.
    ''' </summary>
    Private Sub closeTransparent() Handles sEvents.BeforeClosing
        If Not controlTransparent Is Nothing Then
            controlTransparent.RebuildTree()
            controlTransparent.Close()
        End If
        CodeExtractor.ShowDialog = True
    End Sub

    ''' <summary>
    ''' After a solution opens, the export form's tree is rebuilt if the form exists.
    ''' </summary>
    Private Sub refreshTransparent() Handles sEvents.Opened
        If Not controlTransparent Is Nothing Then
            controlTransparent.RebuildTree()
        End If
        CodeExtractor.ShowDialog = True
    End Sub

    ''' <summary>
    ''' Keeps the host objects where the add-in reads them. The connection that sets up the user
    ''' interface registers every command that executeCommand routes, on a menu under Tools and on
    ''' a toolbar; every other connection loads the settings and messages, checks the licence, adds
    ''' the element-kind combo box to that toolbar and listens to the host's events.
    ''' </summary>
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements IDTExtensibility2.OnConnection
        Dim bars As CommandBars
        Dim commandPrefix As String
        Dim separator As String
        Dim menu As CommandBarPopup
        Dim popup As CommandBarPopup
        Dim toolbar As CommandBar
        Dim hostEvents As EnvDTE80.Events2
        Try
            ' Set first, because AddPopup, AddCommand and the code below read these shared fields.
            CodeExtractor.HostInstance = CType(application, EnvDTE80.DTE2)
            CodeExtractor.DteInstance = CodeExtractor.HostInstance
            CodeExtractor.AddInHost = CType(addInInst, AddIn)
            bars = CType(CodeExtractor.HostInstance.CommandBars, CommandBars)

            If connectMode = ext_ConnectMode.ext_cm_UISetup Then
                ' A name is the segments that executeCommand splits. Its first segment, which
                ' executeCommand skips, is the prefix it searches for, so the name is found
                ' whatever the host puts between the ProgID and the name.
                separator = ResourceLookup.GetText(Nothing, Nothing, 1348462693, 3)
                commandPrefix = CodeExtractor.AddInHost.ProgID & CodeTreeForm.ReadCachedText(6, 1926742155, ChrW(2)) & separator
                ' The submenu is added under the host's Tools menu and captioned with the add-in's
                ' name.
                menu = AddPopup(CType(bars.Item("MenuBar").Controls.Item("Tools"), CommandBarPopup), CodeExtractor.AddInHost.ProgID, CodeExtractor.AddInHost.Name)
                ' Creates a toolbar named after the add-in; other connection modes later find it
                ' by that name to add the combo box.
                toolbar = CType(CodeExtractor.HostInstance.Commands.AddCommandBar(CodeExtractor.AddInHost.Name, vsCommandBarType.vsCommandBarTypeToolbar), CommandBar)
                ' For each of the three scopes: a submenu holding thirteen kind commands, and one
                ' toolbar button for the scope itself.
                For Each scope As String In New String() {CodeTreeForm.ReadCachedText(0, 1926743046, ChrW(&H92)), CodeTreeForm.ReadCachedText(7, 1926743218, ChrW(&H9C)), CodeTreeForm.ReadCachedText(5, 1926743413, ChrW(&HD6))}
                    popup = AddPopup(menu, scope, scope)
                    ' These kind texts come from the same lookups SetCommandKind compares against,
                    ' so each menu command maps back to a CommandKind.
                    For Each kind As String In New String() {StringDecryptor.LookupString(4, GetType(CheckableTreeView.TvItem), 272578451), OutlinePrinter.DecodeString(4, Nothing, 2027932787), _
                            OutlinePrinter.DecodeString(7, Nothing, 2027933077), TokenParser.DecodeCachedString(2, 667826109, Nothing), SourceCodeRenderer.LookupString(1345252642, 14L, 0), _
                            ResourceLookup.GetText(Nothing, Nothing, 1348463033, 0), Tokenizer.ReadTableString(0, 8850864, Nothing, 4), CodeTreeForm.ReadCachedText(7, 1926743142, ChrW(&HD8)), _
                            TokenParser.DecodeCachedString(8, 667826048, Nothing), PreviewPresenter.LookupString(1270821144, 1, " "c), ResourceLookup.GetText(Nothing, Nothing, 1348463063, 5), _
                            Tokenizer.ReadTableString(15, 8850816, Nothing, 4), StringDecryptor.LookupString(8, GetType(OutlineBuilder), 272578013)}
                        ' Appends the command at position Count + 1, the end of the submenu; the
                        ' name ends in scope, separator, kind, giving executeCommand three parts.
                        AddCommand(commandPrefix & scope & separator & kind, kind, kind, 0).AddControl(popup.CommandBar, popup.Controls.Count + 1)
                    Next
                    ' The toolbar button's name ends in the scope alone, giving two parts, so
                    ' executeCommand takes the kind from the combo box.
                    AddCommand(commandPrefix & scope, scope, scope, 0).AddControl(toolbar, toolbar.Controls.Count + 1)
                Next
                ' The five window texts match the cases in executeCommand that open the export
                ' form, settings, startup form, help contents and about dialog.
                For Each window As String In New String() {StringDecryptor.LookupString(6, GetType(Tokenizer.ScanMode), 272578003), OutlinePrinter.DecodeString(3, Nothing, 2027933474), _
                        TokenParser.DecodeCachedString(2, 667825336, Nothing), PreviewPresenter.LookupString(1270821521, 8, ChrW(&H94)), SourceCodeRenderer.LookupString(1345253352, 6L, 7)}
                    ' Window commands are appended to the add-in's submenu after the three scope
                    ' submenus.
                    AddCommand(commandPrefix & window, window, window, 0).AddControl(menu.CommandBar, menu.Controls.Count + 1)
                Next
            Else
                ' Settings and messages are loaded before anything else here; showSettings later
                ' uses Messages.
                CodeExtractor.Provider = New FontColorImporter()
                CodeExtractor.Provider.LoadSettings(False)
                CodeExtractor.Messages = New clsMessages()
                CodeExtractor.Messages.LoadDocument("clsMessages.xml", False)
                CodeExtractor.Translator = New CodeTreeForm()
                ' IsPrinting marks that OnDisconnection has teardown to do.
                CodeExtractor.IsPrinting = True
                Call CheckLicense()

                ' Keeping these event objects in WithEvents fields keeps the handlers of this
                ' class attached.
                hostEvents = CType(CodeExtractor.HostInstance.Events, EnvDTE80.Events2)
                objEvents = hostEvents.CodeModelEvents()
                pItemsEvents = hostEvents.ProjectItemsEvents
                sEvents = hostEvents.SolutionEvents

                ' The combo box is the toolbar's one temporary control, which RemoveControls deletes.
                highlightBtn = bars.Item(CodeExtractor.AddInHost.Name).Controls.Add(MsoControlType.msoControlComboBox, Temporary:=True)
                ' BeginGroup draws a separator before the combo box on the toolbar.
                highlightBtn.BeginGroup = True
                highlightCombo = CType(highlightBtn, CommandBarComboBox)
                ' The same thirteen texts, from the same lookups highlightCmb_Change matches on.
                For Each kind As String In New String() {StringDecryptor.LookupString(2, GetType(Bootstrapper.Stage), 272579484), SourceCodeRenderer.LookupString(1345252972, 10L, 3), _
                        StringDecryptor.LookupString(4, GetType(My.MyApplication), 272579495), SourceCodeRenderer.LookupString(1345249668, 6L, 7), StringDecryptor.LookupString(0, GetType(CodeExtractor.ReportType), 272579505), _
                        SourceCodeRenderer.LookupString(1345249681, 6L, 4), StringDecryptor.LookupString(4, GetType(TokenParser), 272579137), SourceCodeRenderer.LookupString(1345249700, 13L, 1), _
                        StringDecryptor.LookupString(3, GetType(Resources2), 272579159), PreviewPresenter.LookupString(1270821818, 2, ChrW(&H86)), OutlinePrinter.DecodeString(7, Nothing, 2027933412), _
                        CodeTreeForm.ReadCachedText(2, 1926743908, ChrW(&H1E)), ResourceLookup.GetText(Nothing, Nothing, 1348463581, 0)}
                    highlightCombo.AddItem(kind)
                Next
                ' CommandBarComboBox indexes are 1-based, so 1 selects the first item.
                highlightCombo.ListIndex = 1
                ' Called directly so SelectedKind matches the initial selection before the user
                ' changes anything.
                highlightCmb_Change(highlightCombo)
            End If
        Catch ex As Exception
            ' Any failure in either mode is reported without a method name.
            CodeExtractor.ShowError(ex, Nothing)
        End Try
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements IDTExtensibility2.OnBeginShutdown

    End Sub

    <CLSCompliant(False)> _
    Public Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As System.Array) Implements IDTExtensibility2.OnDisconnection
        Try
            CodeExtractor.Logger.Initialize(Tokenizer.ReadTableString(30, 8850536, Nothing, 8), OutlinePrinter.DecodeString(1, Nothing, 2027933235), ResourceLookup.GetText(Nothing, Nothing, 1348464053, 1))

            If CodeExtractor.IsPrinting Then
                CodeExtractor.Logger.WriteLogFile(PreviewPresenter.LookupString(1270821807, 5, "y"c))
                Call RemoveControls()
                If Not CodeExtractor.Provider Is Nothing Then
                    CodeExtractor.Logger.WriteLogFile(CodeTreeForm.ReadCachedText(3, 1926743940, "W"c))
                    CodeExtractor.Provider.Release()
                End If

                CodeExtractor.DteInstance = Nothing
                If Not CodeExtractor.ActiveWindow Is Nothing Then
                    CodeExtractor.Logger.WriteLogFile(OutlinePrinter.DecodeString(8, Nothing, 2027933384))
                    CodeExtractor.ActiveWindow.Close(vsSaveChanges.vsSaveChangesNo)
                    CodeExtractor.ActiveWindow = Nothing
                End If

                ' Failures while disposing the options form or the messages are swallowed. In that
                ' case IsPrinting can stay True.
                Try
                    If Not CodeExtractor.Replacer Is Nothing Then
                        CodeExtractor.Logger.WriteLogFile(TokenParser.DecodeCachedString(2, 667825604, Nothing))
                        CodeExtractor.Replacer.Dispose()
                        CodeExtractor.Replacer = Nothing
                    End If

                    If Not CodeExtractor.Messages Is Nothing Then
                        CodeExtractor.Messages.Dispose()
                        CodeExtractor.Messages = Nothing
                    End If

                    CodeExtractor.Provider = Nothing
                    ' With IsPrinting False, a second disconnection skips all teardown.
                    CodeExtractor.IsPrinting = False
                Catch ex As Exception

                End Try
            End If

        Catch refnullex As System.NullReferenceException
            'do nothing
        Catch ex As Exception

        End Try
        ' Written on every path, including the swallowed exceptions.
        CodeExtractor.Logger.WriteLogFile(TokenParser.DecodeCachedString(0, 667825619, Nothing))
    End Sub

    ''' <summary>
    ''' Only starts a log context; any failure is ignored.
    ''' </summary>
    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements IDTExtensibility2.OnStartupComplete
        Try
            CodeExtractor.Logger.Initialize(Tokenizer.ReadTableString(11, 8850533, Nothing, 5), StringDecryptor.LookupString(2, GetType(ColorEventArgs), 272579464), ResourceLookup.GetText(Nothing, Nothing, 1348464053, 1))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maps the combo box's text to a CommandKind on CommandRouter. Text that matches no case
    ''' leaves SelectedKind unchanged.
    ''' </summary>
    Private Sub highlightCmb_Change(ByVal Ctrl As CommandBarComboBox) Handles highlightCombo.Change
        Dim methodName As String = ResourceLookup.GetText(Nothing, Nothing, 1348464052, 0)
        Try
            CodeExtractor.Logger.Initialize(Tokenizer.ReadTableString(21, 8850532, Nothing, 4), CodeTreeForm.ReadCachedText(6, 1926743934, ChrW(4)), ResourceLookup.GetText(Nothing, Nothing, 1348464048, 4))
            CodeExtractor.Logger.WriteLogFile(Ctrl.Text)

            Select Case Ctrl.Text
                Case StringDecryptor.LookupString(2, GetType(Bootstrapper.Stage), 272579484)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Namespaces
                Case SourceCodeRenderer.LookupString(1345252972, 10L, 3)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Classes
                Case StringDecryptor.LookupString(4, GetType(My.MyApplication), 272579495)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Modules
                Case SourceCodeRenderer.LookupString(1345249668, 6L, 7)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Interfaces
                Case StringDecryptor.LookupString(0, GetType(CodeExtractor.ReportType), 272579505)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Structures
                Case SourceCodeRenderer.LookupString(1345249681, 6L, 4)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Enums
                Case StringDecryptor.LookupString(4, GetType(TokenParser), 272579137)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Delegates
                Case SourceCodeRenderer.LookupString(1345249700, 13L, 1)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Events
                Case StringDecryptor.LookupString(3, GetType(Resources2), 272579159)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Properties
                Case PreviewPresenter.LookupString(1270821818, 2, ChrW(&H86))
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Functions
                Case OutlinePrinter.DecodeString(7, Nothing, 2027933412)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Variables
                Case CodeTreeForm.ReadCachedText(2, 1926743908, ChrW(&H1E))
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Attributes
                Case ResourceLookup.GetText(Nothing, Nothing, 1348463581, 0)
                    CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.AllElements
            End Select

        Catch ex As Exception
            CodeExtractor.ShowError(ex, methodName)
        End Try
    End Sub

    ''' <summary>
    ''' Adding or removing a project item rebuilds the open export tree and sets ShowDialog.
    ''' </summary>
    Private Sub OnProjectItemChanged(ByVal Item As EnvDTE.ProjectItem) Handles pItemsEvents.ItemAdded, pItemsEvents.ItemRemoved
        If Not controlTransparent Is Nothing Then
            controlTransparent.RebuildTree()
        End If
        CodeExtractor.ShowDialog = True
    End Sub

    ''' <summary>
    ''' Same response for a renamed item.
    ''' </summary>
    Private Sub OnProjectItemRenamed(ByVal Item As EnvDTE.ProjectItem, ByVal OldName As String) Handles pItemsEvents.ItemRenamed
        If Not controlTransparent Is Nothing Then
            controlTransparent.RebuildTree()
        End If
        CodeExtractor.ShowDialog = True
    End Sub

    <CLSCompliant(False)> _
    Public Sub QueryStatus(ByVal CmdName As String, ByVal NeededText As vsCommandStatusTextWanted, ByRef StatusOption As vsCommandStatus, ByRef CommandText As Object) Implements IDTCommandTarget.QueryStatus
        StatusOption = vsCommandStatus.vsCommandStatusSupported Or vsCommandStatus.vsCommandStatusEnabled
    End Sub

#Region "Delete Toolbar and menus on disconnect add in"
    ''' <summary>
    ''' Deletes the toolbar controls this class added. The fields are not cleared, so a second call
    ''' tries again, and every exception is swallowed so that disconnection or disposal continues.
    ''' </summary>
    Private Sub RemoveControls()
        Try
            CodeExtractor.Logger.Initialize(Tokenizer.ReadTableString(16, 8850528, Nothing, 0), CodeTreeForm.ReadCachedText(6, 1926743934, ":"c), ResourceLookup.GetText(Nothing, Nothing, 1348464051, 7))
            If Not highLightSep Is Nothing Then
                highLightSep.Delete()
            End If
            If Not highlightBtn Is Nothing Then
                highlightBtn.Delete()
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Removes one text from the command's kind segment, then matches the rest against the thirteen
    ''' kind texts, ignoring case under Option Compare Text. Text that matches nothing leaves
    ''' SelectedKind unchanged.
    ''' </summary>
    Private Sub SetCommandKind(ByVal commandText As String)
        Dim kindText As String
        kindText = commandText.Replace(OutlinePrinter.DecodeString(3, Nothing, 2027932059), ResourceLookup.GetText(Nothing, Nothing, 1348464060, 8))

        Select Case kindText
            Case StringDecryptor.LookupString(4, GetType(CheckableTreeView.TvItem), 272578451)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Namespaces
            Case OutlinePrinter.DecodeString(4, commandText, 2027932787)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Classes
            Case OutlinePrinter.DecodeString(7, Nothing, 2027933077)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Modules
            Case TokenParser.DecodeCachedString(2, 667826109, Nothing)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Interfaces
            Case SourceCodeRenderer.LookupString(1345252642, 14L, 0)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Structures
            Case ResourceLookup.GetText(Nothing, Nothing, 1348463033, 0)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Enums
            Case Tokenizer.ReadTableString(0, 8850864, Nothing, 4)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Delegates
            Case CodeTreeForm.ReadCachedText(7, 1926743142, ChrW(&HD8))
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Events
            Case TokenParser.DecodeCachedString(8, 667826048, Nothing)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Properties
            Case PreviewPresenter.LookupString(1270821144, 1, " "c)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Functions
            Case ResourceLookup.GetText(Nothing, Nothing, 1348463063, 5)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Variables
            Case Tokenizer.ReadTableString(15, 8850816, Nothing, 4)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.Attributes
            Case StringDecryptor.LookupString(8, GetType(OutlineBuilder), 272578013)
                CodeExtractor.ConnectContext.CommandRouter.SelectedKind = CodeExtractor.CommandKind.AllElements
        End Select
    End Sub

    'Remove event handler
    Private Sub rptComplete(ByVal solution As EnvDTE.Project) Handles sEvents.ProjectRemoved
        ' Removing a project rebuilds the open export tree and sets ShowDialog.
        If Not controlTransparent Is Nothing Then
            controlTransparent.RebuildTree()
        End If
        CodeExtractor.ShowDialog = True
    End Sub

    'rename event handler
    Private Sub projRenamed(ByVal sln As Project, ByVal oldname As String) Handles sEvents.ProjectRenamed
        ' Renaming a project gets the same response.
        If Not controlTransparent Is Nothing Then
            controlTransparent.RebuildTree()
        End If
        CodeExtractor.ShowDialog = True
    End Sub

    ''' <summary>
    ''' Releases managed objects only when disposing is True: the toolbar controls, the export form
    ''' and the shared Translator. disposed is set either way, so later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then
                Call RemoveControls()
                If Not controlTransparent Is Nothing Then
                    controlTransparent.Dispose()
                    controlTransparent = Nothing
                End If
                If Not CodeExtractor.Translator Is Nothing Then
                    CodeExtractor.Translator.Dispose()
                    CodeExtractor.Translator = Nothing
                End If
            End If
        End If
        disposed = True
    End Sub

    ''' <summary>
    ''' Disposes managed objects and tells the garbage collector not to finalize this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
End Namespace
