Imports System.ComponentModel
Imports System.Configuration.Install

Namespace VSNETcodePrint2010

    <RunInstaller(True)>
    Partial Public Class clsCustomInstallAction
        Inherits System.Configuration.Install.Installer

        Public Sub New()
            'This call is required by the Component Designer.
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Installation does only the base installer's work; no extra steps run here.
        ''' </summary>
        Public Overrides Sub Install(ByVal savedState As IDictionary)
            MyBase.Install(savedState)

        End Sub
    End Class

End Namespace
