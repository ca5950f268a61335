Namespace App.Rendering

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module ResourceAccess

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("App.Rendering.ResourceAccess", GetType(ResourceAccess).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property GetPreviewIcon() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Global.S1PrintPreviewControl.S1RenderArea.DecodeString(1481736382, 14L, 2), resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GetPrintIcon() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject(Global.S1PrintPreviewControl.S1RenderArea.DecodeString(1481738107, 9L, 3), resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend Function GetFragmentDocument(ByVal fragment As Global.C1.C1Preview.RenderFragment, ByVal key1 As Integer, ByVal key2 As Integer) As Global.C1.C1Preview.C1PrintDocument
            If (key1 Xor key2) - 24 = 0 Then
                Return fragment.Document
            End If
            Return Nothing
        End Function

    End Module
End Namespace
