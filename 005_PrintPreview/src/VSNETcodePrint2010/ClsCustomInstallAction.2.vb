Imports System.ComponentModel
Imports System.Configuration.Install

Namespace VSNETcodePrint2010

    Partial Public Class clsCustomInstallAction
    End Class

End Namespace
