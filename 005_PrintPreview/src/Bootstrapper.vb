''' <summary>
''' The start-up window that the add-in's start-up command shows.
''' </summary>
Friend NotInheritable Class Bootstrapper
    Inherits System.Windows.Forms.Form

    Private Shared resolverRegistered As Boolean

    Friend NotInheritable Class Stage
    End Class

    Friend NotInheritable Class Anchor
    End Class

    Friend NotInheritable Class ResourceAnchor
    End Class

    Friend NotInheritable Class LoaderState
    End Class

    Friend NotInheritable Class ItemTypeNames
    End Class

    ''' <summary>
    ''' Runs from the shared constructors of the add-in's classes; only the first call adds the
    ''' handler that finds a resource in whichever loaded assembly holds it.
    ''' </summary>
    Friend Shared Sub Initialize()
        SyncLock GetType(Bootstrapper)
            If Not resolverRegistered Then
                resolverRegistered = True
                AddHandler AppDomain.CurrentDomain.ResourceResolve, AddressOf ResolveResource
            End If
        End SyncLock
    End Sub

    Private Shared Function ResolveResource(ByVal sender As Object, ByVal args As ResolveEventArgs) As System.Reflection.Assembly
        Return AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(asm) Not asm.IsDynamic AndAlso asm.GetManifestResourceNames().Contains(args.Name))
    End Function

    Friend Shared Function GetTop(Of T0 As Control)(ByVal control As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Integer
        Return control.Top
    End Function

    Friend Shared Sub SetEnabled(Of T0 As Control)(ByVal control As T0, ByVal value As Boolean, ByVal key1 As Char, ByVal key2 As Integer)
        control.Enabled = value
    End Sub

    ''' <summary>
    ''' Fonts taken from the editor can't be edited one by one.
    ''' </summary>
    Friend Shared Function IsLocked(Of T0 As S1PrintPreviewControl.clsFonts)(ByVal fonts As T0, ByVal key1 As Integer, ByVal key2 As Char) As Boolean
        Return fonts.UseEditorFonts
    End Function

    Friend Shared Sub SetPreviewActions(Of T0 As S1PrintPreviewControl.S1PrintPreviewControl)(ByVal control As T0, ByVal actions As C1.Win.C1Preview.C1PreviewActionFlags, ByVal key1 As Integer, ByVal key2 As Integer)
        control.AvailablePreviewActions = actions
    End Sub

    ''' <summary>
    ''' The selector is (key1 Xor key2) - 15: 0 sets the top margin, 1 the left margin.
    ''' </summary>
    Friend Shared Sub ApplyMargin(Of T0 As S1PrintPreviewControl.S1PrintDocument)(ByVal document As T0, ByVal margin As C1.C1Preview.Unit, ByVal key1 As Char, ByVal key2 As Integer)
        Select Case (AscW(key1) Xor key2) - 15
            Case 0
                document.MarginTop = margin
            Case 1
                document.MarginLeft = margin
        End Select
    End Sub
End Class
