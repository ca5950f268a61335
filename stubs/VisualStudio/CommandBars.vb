' Stands in for Visual Studio's commands and command bars (EnvDTE Commands / Command and Office's
' CommandBars, CommandBar, CommandBarControls and the button, popup and combo box controls): the
' commands that add-ins register, and the menus, toolbars and context menus that the host's window
' shows from these bars.
Imports Extensibility
Imports Microsoft.VisualStudio.CommandBars

Public Class CommandsModel
    Inherits Items

    Private ReadOnly _dte As Dte

    Public Sub New(dte As Dte)
        MyBase.New(dte, Function(c) DirectCast(c, CommandModel).Name, GetType(Commands), GetType(Commands2))
        _dte = dte
    End Sub

    Public Overloads Function Item(index As Object, id As Integer) As Object
        Return Item(index)
    End Function

    Public Function AddNamedCommand(addIn As AddInModel, name As String, buttonText As String, tooltip As String, msoButton As Boolean, bitmap As Integer, ByRef contextUIGUIDs As Object(), disabledFlags As Integer) As CommandModel
        If List.Cast(Of CommandModel).Any(Function(c) c.Name = addIn.ProgID & "." & name) Then Throw New ArgumentException("The command " & name & " exists.")
        Dim command As New CommandModel(Me, addIn, name, buttonText, tooltip, CType(disabledFlags, vsCommandStatus))
        List.Add(command)
        Return command
    End Function

    Public Function AddNamedCommand2(addIn As AddInModel, name As String, buttonText As String, tooltip As String, msoButton As Boolean, bitmap As Object, ByRef contextUIGUIDs As Object(), statusValue As Integer, styleFlags As Integer, controlType As vsCommandControlType) As CommandModel
        Return AddNamedCommand(addIn, name, buttonText, tooltip, msoButton, 0, contextUIGUIDs, statusValue)
    End Function

    ''' <summary>
    ''' A toolbar, a context menu, or a menu under the given bar.
    ''' </summary>
    Public Function AddCommandBar(name As String, type As vsCommandBarType, parent As Object, position As Integer) As CommandBarModel
        If type = vsCommandBarType.vsCommandBarTypeMenu Then
            Dim popup = DirectCast(parent, CommandBarModel).Controls.Add(MsoControlType.msoControlPopup, Reflection.Missing.Value, Reflection.Missing.Value, position, Reflection.Missing.Value)
            popup.Caption = name
            Return popup.CommandBar
        End If
        Return _dte.CommandBars.Add(name, If(type = vsCommandBarType.vsCommandBarTypePopup, MsoBarPosition.msoBarPopup, MsoBarPosition.msoBarTop), False, True)
    End Function

    Public Sub RemoveCommandBar(bar As CommandBarModel)
        bar.Delete()
    End Sub

    ''' <summary>
    ''' A command by its full name, or by the name its add-in gave it.
    ''' </summary>
    Public Function Find(name As String) As CommandModel
        Return List.Cast(Of CommandModel).FirstOrDefault(Function(c) c.Name = name OrElse c.Name = c.AddIn.ProgID & "." & name)
    End Function

    ''' <summary>
    ''' What the add-in says of its command; an add-in that is not loaded leaves the status that
    ''' it registered the command with.
    ''' </summary>
    Public Function Status(command As CommandModel) As vsCommandStatus
        Dim target = TryCast(command.AddIn.Object, IDTCommandTarget)
        If target Is Nothing Then Return command.DisabledStatus
        Dim result As vsCommandStatus = vsCommandStatus.vsCommandStatusUnsupported
        Dim text As Object = Nothing
        target.QueryStatus(command.Name, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, result, text)
        Return result
    End Function

    ''' <summary>
    ''' Runs a command: its add-in is loaded first if need be, and Exec is called only while
    ''' QueryStatus reports it enabled. Returns whether the add-in handled it.
    ''' </summary>
    Public Function Run(command As CommandModel) As Boolean
        If Not command.AddIn.Connected Then command.AddIn.Connect(_dte, ext_ConnectMode.ext_cm_AfterStartup)
        If (Status(command) And vsCommandStatus.vsCommandStatusEnabled) = 0 Then Return False
        Dim handled As Boolean
        DirectCast(command.AddIn.Object, IDTCommandTarget).Exec(command.Name, vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, handled)
        Return handled
    End Function
End Class

Public Class CommandModel
    Inherits Played

    Public ReadOnly Property Collection As CommandsModel
    Public ReadOnly Property AddIn As AddInModel
    Public ReadOnly Property LocalizedName As String
    Public ReadOnly Property ButtonText As String
    Public ReadOnly Property Tooltip As String
    Public ReadOnly Property DisabledStatus As vsCommandStatus

    Public Sub New(collection As CommandsModel, addIn As AddInModel, name As String, buttonText As String, tooltip As String, disabledStatus As vsCommandStatus)
        MyBase.New(GetType(Command))
        Me.Collection = collection
        Me.AddIn = addIn
        LocalizedName = name
        Me.ButtonText = buttonText
        Me.Tooltip = tooltip
        Me.DisabledStatus = disabledStatus
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return AddIn.ProgID & "." & LocalizedName
        End Get
    End Property

    Public ReadOnly Property IsAvailable As Boolean
        Get
            Return (Collection.Status(Me) And vsCommandStatus.vsCommandStatusEnabled) <> 0
        End Get
    End Property

    ''' <summary>
    ''' A button for the command on a bar, at a one-based position.
    ''' </summary>
    Public Function AddControl(owner As CommandBarModel, position As Integer) As CommandBarControlModel
        Dim button = owner.Controls.Add(MsoControlType.msoControlButton, Reflection.Missing.Value, Reflection.Missing.Value, If(position < 1, Reflection.Missing.Value, CObj(position)), Reflection.Missing.Value)
        button.Command = Me
        button.Caption = ButtonText
        button.TooltipText = Tooltip
        Return button
    End Function

    Public Sub Delete()
        Collection.List.Remove(Me)
    End Sub
End Class

''' <summary>
''' The host's bars: its menu bar, the Standard toolbar, the editor's and Solution Explorer's
''' context menus, and the bars that add-ins add.
''' </summary>
Public Class CommandBarsModel
    Inherits Items

    ''' <summary>Raised whenever a bar or control changes, so that the window shows it.</summary>
    Public Event Changed()

    Public Sub New()
        MyBase.New(Nothing, Function(b) DirectCast(b, CommandBarModel).Name, GetType(CommandBars), GetType(_CommandBars))
        Dim menuBar As New CommandBarModel(Me, "MenuBar", MsoBarType.msoBarTypeMenuBar)
        List.Add(menuBar)
        For Each menu In {"File", "Tools", "Help"}
            menuBar.Controls.Add(MsoControlType.msoControlPopup, Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value, Reflection.Missing.Value).Caption = menu
        Next
        List.Add(New CommandBarModel(Me, "Standard", MsoBarType.msoBarTypeNormal))
        For Each contextMenu In {"Code Window", "Solution", "Project", "Item", "Folder"}
            List.Add(New CommandBarModel(Me, contextMenu, MsoBarType.msoBarTypePopup))
        Next
    End Sub

    Public Sub Touch()
        RaiseEvent Changed()
    End Sub

    Public ReadOnly Property ActiveMenuBar As CommandBarModel
        Get
            Return DirectCast(List(0), CommandBarModel)
        End Get
    End Property

    Public Function Add(name As Object, position As Object, menuBar As Object, temporary As Object) As CommandBarModel
        Dim popup = Not Omitted(position) AndAlso CInt(position) = MsoBarPosition.msoBarPopup
        Dim bar As New CommandBarModel(Me, If(Omitted(name), "Custom " & List.Count, CStr(name)), If(popup, MsoBarType.msoBarTypePopup, MsoBarType.msoBarTypeNormal))
        List.Add(bar)
        Touch()
        Return bar
    End Function
End Class

Public Class CommandBarModel
    Inherits Played

    Public ReadOnly Property Bars As CommandBarsModel
    Public Property Name As String
    Public ReadOnly Property Type As MsoBarType
    Public ReadOnly Property Controls As CommandBarControlsModel
    Private _visible As Boolean = True

    Public Sub New(bars As CommandBarsModel, name As String, type As MsoBarType)
        MyBase.New(GetType(CommandBar))
        Me.Bars = bars
        Me.Name = name
        Me.Type = type
        Controls = New CommandBarControlsModel(Me)
    End Sub

    Public Property Visible As Boolean
        Get
            Return _visible
        End Get
        Set(value As Boolean)
            _visible = value
            Bars.Touch()
        End Set
    End Property

    Public Property Enabled As Boolean = True

    Public Sub Delete()
        Bars.List.Remove(Me)
        Bars.Touch()
    End Sub
End Class

Public Class CommandBarControlsModel
    Inherits Items

    Public Sub New(bar As CommandBarModel)
        MyBase.New(bar, Function(c) DirectCast(c, CommandBarControlModel).Caption, GetType(CommandBarControls))
    End Sub

    Public ReadOnly Property Bar As CommandBarModel
        Get
            Return DirectCast(Parent, CommandBarModel)
        End Get
    End Property

    ''' <summary>
    ''' A button, popup or combo box, before the control at a one-based position or at the end.
    ''' </summary>
    Public Function Add(type As Object, id As Object, parameter As Object, before As Object, temporary As Object) As CommandBarControlModel
        Dim kind = If(Omitted(type), MsoControlType.msoControlButton, CType(CInt(type), MsoControlType))
        Dim control As New CommandBarControlModel(Bar, kind)
        Dim at = If(Omitted(before), List.Count, Math.Max(0, Math.Min(List.Count, CInt(before) - 1)))
        List.Insert(at, control)
        Bar.Bars.Touch()
        Return control
    End Function
End Class

''' <summary>
''' A control on a bar: a button (which may run a command), a popup menu with its own bar, or a
''' combo box.
''' </summary>
Public Class CommandBarControlModel
    Inherits Played

    Public ReadOnly Property Parent As CommandBarModel
    Public ReadOnly Property Type As MsoControlType
    Public ReadOnly Property CommandBar As CommandBarModel
    Public ReadOnly Property Entries As New List(Of String)
    Public Property Command As CommandModel
    Private _caption As String = ""
    Private _text As String = ""
    Private _visible As Boolean = True
    Private _enabled As Boolean = True

    Public Event Click As _CommandBarButtonEvents_ClickEventHandler
    Public Event Change As _CommandBarComboBoxEvents_ChangeEventHandler

    Public Sub New(parent As CommandBarModel, type As MsoControlType)
        MyBase.New(InterfacesOf(type))
        Me.Parent = parent
        Me.Type = type
        If type = MsoControlType.msoControlPopup Then CommandBar = New CommandBarModel(parent.Bars, "", MsoBarType.msoBarTypePopup)
    End Sub

    Private Shared Function InterfacesOf(type As MsoControlType) As System.Type()
        Select Case type
            Case MsoControlType.msoControlPopup
                Return {GetType(CommandBarPopup), GetType(CommandBarControl)}
            Case MsoControlType.msoControlComboBox, MsoControlType.msoControlDropdown, MsoControlType.msoControlEdit
                Return {GetType(CommandBarComboBox), GetType(_CommandBarComboBox), GetType(_CommandBarComboBoxEvents_Event), GetType(CommandBarControl)}
        End Select
        Return {GetType(CommandBarButton), GetType(_CommandBarButton), GetType(_CommandBarButtonEvents_Event), GetType(CommandBarControl)}
    End Function

    Public ReadOnly Property Controls As CommandBarControlsModel
        Get
            Return CommandBar?.Controls
        End Get
    End Property

    Public Property Caption As String
        Get
            Return _caption
        End Get
        Set(value As String)
            _caption = value
            If CommandBar IsNot Nothing Then CommandBar.Name = value
            Parent.Bars.Touch()
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return _visible
        End Get
        Set(value As Boolean)
            _visible = value
            Parent.Bars.Touch()
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return _enabled
        End Get
        Set(value As Boolean)
            _enabled = value
            Parent.Bars.Touch()
        End Set
    End Property

    Public Property BeginGroup As Boolean
    Public Property Tag As String = ""
    Public Property TooltipText As String = ""

    Public ReadOnly Property Index As Integer
        Get
            Return Parent.Controls.List.IndexOf(Me) + 1
        End Get
    End Property

    Public Sub Delete(temporary As Object)
        Parent.Controls.List.Remove(Me)
        Parent.Bars.Touch()
    End Sub

    ''' <summary>
    ''' What choosing the control does: a command's button runs the command, another button
    ''' raises Click.
    ''' </summary>
    Public Sub Execute()
        If Command IsNot Nothing Then
            Command.Collection.Run(Command)
        Else
            RaiseEvent Click(DirectCast(Proxy(), CommandBarButton), False)
        End If
    End Sub

    Public Sub AddItem(text As String, index As Object)
        Entries.Insert(If(Omitted(index), Entries.Count, Math.Max(0, Math.Min(Entries.Count, CInt(index) - 1))), text)
        Parent.Bars.Touch()
    End Sub

    Public Sub RemoveItem(index As Integer)
        Entries.RemoveAt(index - 1)
        Parent.Bars.Touch()
    End Sub

    Public Sub Clear()
        Entries.Clear()
        Parent.Bars.Touch()
    End Sub

    Public Property ListIndex As Integer
        Get
            Return Entries.IndexOf(_text) + 1
        End Get
        Set(value As Integer)
            Text = If(value >= 1 AndAlso value <= Entries.Count, Entries(value - 1), "")
        End Set
    End Property

    Public Property Text As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
            Parent.Bars.Touch()
        End Set
    End Property

    ''' <summary>
    ''' The user chose or typed a text in the combo box.
    ''' </summary>
    Public Sub Choose(text As String)
        _text = text
        RaiseEvent Change(DirectCast(Proxy(), CommandBarComboBox))
    End Sub
End Class
