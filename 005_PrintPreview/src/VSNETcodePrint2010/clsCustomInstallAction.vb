Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Configuration.Install
Imports System.ComponentModel
Imports PrintPreview

Namespace VSNETcodePrint2010

''' <summary>
''' This class provides custom install actions for the add-in setup.
''' </summary>
''' <remarks></remarks>
<RunInstaller(True)> Public Class clsCustomInstallAction
    Inherits System.Configuration.Install.Installer

    Protected Overrides Sub Dispose( _
        ByVal disposing As Boolean)

        Try
            ' If we have components
            ' that need to be destroyed,
            ' do it in here
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            ' clean up anything else
            ' necessary
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'This method is required for Component Designer support.
    'Do not change the method contents inside the source code editor. The designer might
    'not be able to load this method if it was changed manually.
    Private Sub InitializeComponent()
        components = New Container()
    End Sub

#Region " Component Designer generated code "

    'Component overrides dispose to clean up component list.

    Private components As System.ComponentModel.IContainer

    'Required by the Component Designer
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent

    End Sub

#End Region

    ''' <summary>
    ''' Also used as the folder name under the common application data folder.
    ''' </summary>
    Private Const COMPONENT_NAME As String = "clsCustomInstallAction"
    ''' <summary>
    ''' These keys link Install and Uninstall through the saved installer state; a key must stay the
    ''' same in both places.
    ''' </summary>
    Private Const STATE_SAVER_KEY_VS2005ADDIN_FILE_NAME As String = "VS2005AddinFilename"
    Private Const STATE_SAVER_KEY_VS2008ADDIN_FILE_NAME As String = "VS2008AddinFilename"
    Private Const STATE_SAVER_KEY_VS2010ADDIN_FILE_NAME As String = "VS2010AddinFilename"
    Private Const STATE_SAVER_KEY_VS2011ADDIN_FILE_NAME As String = "VS2011AddinFilename"

    ''' <summary>
    ''' Copies the file into TargetPath, creating the folder if needed. Returns the full target
    ''' path, or an empty string after showing a message if anything fails; callers treat empty as
    ''' "not copied".
    ''' </summary>
    Private Function CopyFileToFolder( _
                                  ByVal SourceFilename As String, _
                                  ByVal TargetPath As String) As String

        Dim objFIle As IO.FileInfo
        Dim TargetFilename As String
        Dim TargetFullFilename As String
        Dim sMsg As String

        Try

            objFIle = New IO.FileInfo(SourceFilename)
            TargetFilename = objFIle.Name

            '   Check if folder exists
            If Not IO.Directory.Exists(TargetPath) Then

                '   Folder does not exist: create it
                IO.Directory.CreateDirectory(TargetPath)

            End If

            objFIle = New IO.FileInfo(SourceFilename)

            If objFIle.Exists Then

                '   Copy file to target folder
                TargetFullFilename = IO.Path.Combine(TargetPath, TargetFilename)
                ' Overwrites a copy left by an earlier install.
                objFIle.CopyTo(TargetFullFilename, True)


            Else

                sMsg = String.Format( _
                    clsMessages.AddinInstall_FileDoesNotExist, _
                    SourceFilename, _
                    TargetPath)

                MsgBox(sMsg, MsgBoxStyle.Critical)

                ' Failure is signalled by the empty return rather than an exception, so setup
                ' keeps going.
                Return String.Empty

            End If

        Catch ex As Exception

            Dim MessageText As String = _
                String.Format(clsMessages.Installer_CopyAddinFileError, _
                SourceFilename, _
                TargetPath, _
                ex.ToString)

            MsgBox(MessageText, MsgBoxStyle.Critical)

            Return String.Empty

        End Try

        ' Function completed successfully
        Return TargetFullFilename

    End Function


    '   Overrides install method: points the add-in file to the installed
    '   assembly and copies it to the application data folders.
    Public Overloads Overrides Sub Install( _
                ByVal stateSaver As System.Collections.IDictionary)

        Dim myAssembly As System.Reflection.Assembly
        Dim strVS2005AddinAssemblyLocation As String
        Dim strVS2005ApplicationDataPath As String
        Dim strVS2008ApplicationDataPath As String
        Dim strVS2010ApplicationDataPath As String
        Dim folderXmlNode As System.Xml.XmlNode
        Dim fiVS2005AddinAssembly As IO.FileInfo
        Dim xmlDoc As System.Xml.XmlDocument
        Dim BackupFilename As String

        Try

            ' Install from base class
            MyBase.Install(stateSaver)

            ' The assembly holding this installer; its folder locates the .AddIn file and its path
            ' is written into that file.
            myAssembly = System.Reflection.Assembly.GetExecutingAssembly()

            xmlDoc = New System.Xml.XmlDocument

            '   Get application data path
            strVS2005ApplicationDataPath = IO.Path.Combine( _
                System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), _
                "VSNETcodePrint\VSNETcodePrint2005\VSNETcodePrint2005")
            strVS2008ApplicationDataPath = IO.Path.Combine( _
                System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), _
                "VSNETcodePrint\VSNETcodePrint2008\VSNETcodePrint2008")
            strVS2010ApplicationDataPath = IO.Path.Combine( _
                System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), _
                "VSNETcodePrint\VSNETcodePrint2010\VSNETcodePrint2010")

            '   Get add-in file location
            strVS2005AddinAssemblyLocation = IO.Path.Combine( _
                IO.Path.GetDirectoryName(myAssembly.Location), _
                IO.Path.GetDirectoryName(myAssembly.Location) & "\VSNETcodePrint2010.AddIn")

            fiVS2005AddinAssembly = _
                New IO.FileInfo(strVS2005AddinAssemblyLocation)

            Try

                xmlDoc.Load(fiVS2005AddinAssembly.FullName)

                ' Set the assembly path in the add-in file
                For Each folderXmlNode In xmlDoc.Item("Extensibility").Item("Addin")

                    ' Only the first AddinFileName element gets the path; any later one is left as
                    ' it was.
                    If folderXmlNode.Name = "AddinFileName" Then

                        folderXmlNode.InnerText = myAssembly.Location

                        Exit For

                    End If

                Next

                ' Save modified XML file
                xmlDoc.Save(fiVS2005AddinAssembly.FullName)

                ' Copy add-in file for Visual Studio 2005
                BackupFilename = _
                    CopyFileToFolder( _
                    fiVS2005AddinAssembly.FullName, _
                    strVS2005ApplicationDataPath)

                ' The 2008 and 2010 copies are attempted only if the 2005 copy succeeded, and each
                ' key is saved only for a copy that exists, so Uninstall deletes nothing it did
                ' not create.
                If Not String.IsNullOrEmpty(BackupFilename) Then

                    ' Add file(s) to UNDO in background
                    stateSaver.Add( _
                        STATE_SAVER_KEY_VS2005ADDIN_FILE_NAME, _
                        BackupFilename)

                    ' Copy add-in file for Visual Studio 2008
                    BackupFilename = _
                        CopyFileToFolder( _
                        fiVS2005AddinAssembly.FullName, _
                        strVS2008ApplicationDataPath)

                    If Not String.IsNullOrEmpty(BackupFilename) Then

                        ' Add file(s) to UNDO in background
                        stateSaver.Add( _
                            STATE_SAVER_KEY_VS2008ADDIN_FILE_NAME, _
                            BackupFilename)

                    End If

                    ' Copy add-in file for Visual Studio 2010
                    BackupFilename = _
                        CopyFileToFolder( _
                        fiVS2005AddinAssembly.FullName, _
                        strVS2010ApplicationDataPath)

                    If Not String.IsNullOrEmpty(BackupFilename) Then

                        ' Add file(s) to UNDO in background
                        stateSaver.Add( _
                            STATE_SAVER_KEY_VS2010ADDIN_FILE_NAME, _
                            BackupFilename)

                    End If

                End If


            Catch ex As System.Exception

                ' Wraps a load, save or copy failure with the add-in file path so the message
                ' shows which file was involved.
                Throw New Configuration.Install.InstallException( _
                    String.Concat( _
                    "Cannot change 2005 add-in settings:" & vbCrLf, _
                    fiVS2005AddinAssembly.FullName, _
                    vbCrLf & vbCrLf, _
                    ex.ToString, _
                    vbCrLf & vbCrLf))

            End Try

        Catch ex As System.Exception

            ' Any failure, including the InstallException thrown above, ends here and goes to
            ' ShowError instead of back to the installer, so Install returns normally.
            CodeExtractor.ShowError(ex, CodeExtractor.DiagnosticLog.GetCurrentMethodName())

        End Try

    End Sub


    '   Overrides uninstall method: removes the add-in files
    '   that were copied during installation.
    Public Overloads Overrides Sub Uninstall( _
          ByVal savedState As System.Collections.IDictionary)

        Dim strVS2005AddinFilename As String
        Dim strVS2008AddinFilename As String
        Dim strVS2010AddinFilename As String

        Try

            ' Delete Visual Studio 2005 add-in file
            strVS2005AddinFilename = _
                CStr(savedState.Item(STATE_SAVER_KEY_VS2005ADDIN_FILE_NAME))

            ' File.Exists returns False for a null or empty path, so an entry that was never saved
            ' is skipped.
            If System.IO.File.Exists(strVS2005AddinFilename) Then

                ' Errors for one file are swallowed so the remaining files are still tried.
                Try

                    ' Remove existing read-only attribute
                    System.IO.File.SetAttributes( _
                        strVS2005AddinFilename, _
                        IO.FileAttributes.Normal)

                    ' Delete file from installation folder
                    System.IO.File.Delete(strVS2005AddinFilename)

                Catch ex As System.Exception

                End Try

            End If

            ' Delete Visual Studio 2008 add-in file
            strVS2008AddinFilename = _
                CStr(savedState.Item(STATE_SAVER_KEY_VS2008ADDIN_FILE_NAME))

            ' File.Exists returns False for a null or empty path, so an entry that was never saved
            ' is skipped.
            If System.IO.File.Exists(strVS2008AddinFilename) Then

                Try

                    ' Remove existing read-only attribute
                    System.IO.File.SetAttributes( _
                        strVS2008AddinFilename, _
                        IO.FileAttributes.Normal)

                    ' Delete file from installation folder
                    System.IO.File.Delete(strVS2008AddinFilename)

                Catch ex As System.Exception

                End Try

            End If


            ' Delete Visual Studio 2010 add-in file
            strVS2010AddinFilename = _
                CStr(savedState.Item(STATE_SAVER_KEY_VS2010ADDIN_FILE_NAME))

            ' A copied file may carry the read-only flag, and File.Delete fails on read-only
            ' files, so the attributes are reset first.
            If System.IO.File.Exists(strVS2010AddinFilename) Then

                Try

                    ' Remove existing read-only attribute
                    System.IO.File.SetAttributes( _
                        strVS2010AddinFilename, _
                        IO.FileAttributes.Normal)

                    ' Delete file from installation folder
                    System.IO.File.Delete(strVS2010AddinFilename)

                Catch ex As System.Exception

                End Try

            End If

        Catch ex As System.Exception

            CodeExtractor.ShowError(ex, CodeExtractor.DiagnosticLog.GetCurrentMethodName())

        End Try

    End Sub

End Class

End Namespace
