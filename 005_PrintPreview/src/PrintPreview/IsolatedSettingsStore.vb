' Keeps XML documents in per-user, per-assembly isolated storage, under a base folder chosen when
' the store is opened. OpenStore must succeed first, because the other instance methods use the
' store and basePath it sets. The copy methods parse an XML file from disk, make sure the base
' folder exists, and write the document into the store under its bare file name. LoadDocument
' reads a stored document back and, if that fails, patches the fresh document with a node taken
' from a companion file in the store. The other instance methods open a log context titled from
' pageInfo, and most pass caught exceptions to CodeExtractor.ShowError.
Option Explicit On

Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Xml

Namespace PrintPreview
    Friend NotInheritable Class IsolatedSettingsStore

        ''' <summary>
        ''' Groups a name, a path, a parsed XmlDocument and raw bytes. LayoutKind.Auto lets the
        ''' runtime order these fields, so the structure has no fixed memory layout for interop.
        ''' </summary>
        <StructLayout(LayoutKind.Auto)>
        Friend Structure StoredDocument
            Friend Name As String
            Friend Path As String
            Friend Document As XmlDocument
            Friend Data As Byte()
        End Structure

        ''' <summary>
        ''' Stays Nothing until OpenStore succeeds, so any other instance method called before then
        ''' fails inside its own Try.
        ''' </summary>
        Private store As IsolatedStorageFile = Nothing
        ''' <summary>
        ''' Folder inside the store that the copy and replace methods join file names onto.
        ''' </summary>
        Private basePath As String
        Private pageInfo As New MainForm2.PageInfo()

        Public Sub New()
            ' This title is the first argument of every Logger.Initialize call in the class.
            pageInfo.Title = PreviewPresenter.LookupString(1270824106, 4, "9"c)
        End Sub

        ''' <summary>
        ''' Returns False instead of throwing when the permission demand or opening the store fails.
        ''' </summary>
        Friend Function OpenStore(ByVal folder As String) As Boolean
            OpenStore = True
            Dim permission As New IsolatedStorageFilePermission(PermissionState.Unrestricted)
            permission.UsageAllowed = IsolatedStorageContainment.AssemblyIsolationByUser
            permission.UserQuota = 512
            Try
                ' Demand walks the callers and throws unless they are granted isolated storage by
                ' user and assembly with at least the 512-byte quota set above.
                permission.Demand()
                OpenStore = True
                store = IsolatedStorageFile.GetUserStoreForAssembly()
                ' Set only after the store opens, so a failed call leaves any earlier basePath in
                ' place.
                basePath = folder
            Catch ex As Exception
                OpenStore = False
            End Try
        End Function

        ''' <summary>
        ''' Creates the folder in the store when HasEntries finds no match for it. It removes
        ''' nothing.
        ''' </summary>
        Friend Sub DeleteFile(ByVal folder As String)
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464051, 7)
            Try
                CodeExtractor.Logger.Initialize(pageInfo.Title, OutlinePrinter.DecodeString(4, folder, 2027929955), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))
                If Not HasEntries(folder) Then
                    store.CreateDirectory(folder)
                End If
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try
        End Sub

        ''' <summary>
        ''' True when the store has at least one directory matching folder, so for a plain folder
        ''' name it answers whether that folder exists.
        ''' </summary>
        Friend Function HasEntries(ByVal folder As String) As Boolean
            Dim names As Array
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464052, 0)
            HasEntries = False
            Try
                CodeExtractor.Logger.Initialize(pageInfo.Title, CodeTreeForm.ReadCachedText(5, 1926744245, "¯"c), ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4))
                Try
                    names = store.GetDirectoryNames(folder)
                    ' Any failure in the lookup, such as an invalid path or a closed store, counts
                    ' as no entries.
                    HasEntries = Not (TryCast(names, String()).Length = 0)
                Catch ex As Exception
                    HasEntries = False
                End Try
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try
        End Function

        Friend Function ContainsFile(ByVal fileName As String) As Boolean
            Dim found As Array = Nothing
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
            ContainsFile = True
            Try
                CodeExtractor.Logger.Initialize(pageInfo.Title, Tokenizer.ReadTableString(6, 8851413, fileName, 1), ResourceLookup.GetString(Nothing, Nothing, 1348464050, 6))
                Try
                    ' GetFileName drops the directories, so "C:\in\a.xml" is looked up as
                    ' basePath\a.xml, and any match means the file is present.
                    found = store.GetFileNames(Path.Combine(basePath, Path.GetFileName(fileName)))
                    ContainsFile = Not (CType(found, String()).Length = 0)
                Catch ex As Exception
                    ContainsFile = False
                End Try
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try
        End Function

        Friend Sub SaveDocument(ByVal fileName As String)
            Dim storePath As String = Nothing
            Dim stream As IsolatedStorageFileStream = Nothing
            Dim document As XmlDocument = Nothing
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464049, 5)
            Try
                CodeExtractor.Logger.Initialize(pageInfo.Title, Tokenizer.ReadTableString(0, 8851238, fileName, 5), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))
                ' Makes sure the base folder exists before the stream is opened, because the
                ' IsolatedStorageFileStream constructor does not create missing folders.
                If Not HasEntries(basePath) Then
                    CodeExtractor.Logger.WriteLogFile(String.Format(PreviewPresenter.LookupString(1270824136, 2, "Ë"c), basePath))
                    DeleteFile(basePath)
                End If
                ' Only the bare file name is kept, so copies from different disk folders that
                ' share a name overwrite each other in the store.
                storePath = Path.Combine(basePath, Path.GetFileName(fileName))
                CodeExtractor.Logger.WriteLogFile(String.Format(OutlinePrinter.DecodeString(4, fileName, 2027929969), fileName))
                ' The target is opened with FileMode.Create only after the source is parsed. A
                ' Load that fails therefore leaves an existing copy untouched.
                document = New XmlDocument()
                CodeExtractor.Logger.WriteLogFile(String.Format(StringDecryptor.LookupString(4, GetType(CodeExtractor.StringKey), 272578925), fileName))
                document.Load(fileName)
                stream = New IsolatedStorageFileStream(storePath, FileMode.Create, FileAccess.Write, store)
                CodeExtractor.Logger.WriteLogFile(String.Format(PreviewPresenter.LookupString(1270824146, 7, "°"c), fileName))
                document.Save(stream)
                stream.Close()
                stream.Dispose()
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try
        End Sub

        ''' <summary>
        ''' Works like SaveDocument, except that the stored name comes from targetName while the
        ''' content is parsed from sourceFile.
        ''' </summary>
        Friend Sub WriteDocument(ByVal sourceFile As String, ByVal targetName As String)
            Dim storePath As String = Nothing
            Dim stream As IsolatedStorageFileStream = Nothing
            Dim document As XmlDocument = Nothing
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464048, 4)
            Try
                CodeExtractor.Logger.Initialize(pageInfo.Title, Tokenizer.ReadTableString(27, 8851235, sourceFile, 0), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))
                If Not HasEntries(basePath) Then
                    CodeExtractor.Logger.WriteLogFile(String.Format(PreviewPresenter.LookupString(1270824143, 5, "3"c), basePath))
                    DeleteFile(basePath)
                End If
                storePath = Path.Combine(basePath, Path.GetFileName(targetName))
                CodeExtractor.Logger.WriteLogFile(String.Format(OutlinePrinter.DecodeString(0, targetName, 2027929973), sourceFile))
                document = New XmlDocument()
                CodeExtractor.Logger.WriteLogFile(String.Format(StringDecryptor.LookupString(1, GetType(TypeMarker), 272578920), sourceFile))
                document.Load(sourceFile)
                stream = New IsolatedStorageFileStream(storePath, FileMode.Create, FileAccess.Write, store)
                CodeExtractor.Logger.WriteLogFile(String.Format(PreviewPresenter.LookupString(1270824150, 3, "y"c), sourceFile))
                document.Save(stream)
                TryCast(stream, IsolatedStorageFileStream).Close()
                stream.Dispose()
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try
        End Sub

        ''' <summary>
        ''' Saves an in-memory document to the store, retrying when the file cannot be opened or
        ''' written, for example because another handle holds it.
        ''' </summary>
        Friend Sub WriteXmlFile(ByVal document As XmlDocument, ByVal fileName As String)
            Dim saved As Boolean = False
            Dim storePath As String = Nothing
            Dim attempt As Integer = 0
            Dim stream As IsolatedStorageFileStream = Nothing
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
            Try
                CodeExtractor.Logger.Initialize(pageInfo.Title, SourceCodeRenderer.LookupString(1345249577, 11L, 8), ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2))
                ' Unlike the copy methods, fileName is joined as given, so a relative subpath
                ' inside basePath is kept.
                storePath = Path.Combine(basePath, fileName)
                CodeExtractor.Logger.WriteLogFile(String.Format(TokenParser.DecodeCachedString(3, 667825528, Nothing), storePath))
                saved = False
                attempt = 1
                CodeExtractor.Logger.WriteLogFile(String.Format(StringDecryptor.LookupString(7, GetType(ConfigReader.EntryKey), 272578825)))
                ' attempt starts at 1 and the loop runs while it is below 5, so there are at most
                ' four tries. If all four fail, the loop ends after about four seconds of sleeping
                ' with nothing saved and no error shown.
                Do While Not saved AndAlso attempt < 5
                    saved = True
                    Try
                        stream = New IsolatedStorageFileStream(storePath, FileMode.Create, FileAccess.Write, store)
                        document.Save(stream)
                        stream.Close()
                        stream.Dispose()
                    Catch ex As Exception
                        ' Releases a half-opened stream so that the next FileMode.Create attempt
                        ' is not blocked by this method's own handle.
                        If stream IsNot Nothing Then stream.Dispose()
                        stream = Nothing
                        saved = False
                        attempt += 1
                        Threading.Thread.Sleep(1000)
                    End Try
                Loop
            Catch ex As Exception
                CodeExtractor.ShowError(ex, procName)
            End Try
        End Sub

        ''' <summary>
        ''' fileName is opened in the store exactly as given, without basePath. The returned
        ''' document may be empty or patched if loading fails.
        ''' </summary>
        Friend Function LoadDocument(ByVal fileName As String) As XmlDocument
            Dim stream As IsolatedStorageFileStream
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464054, 2)
            Dim document As New XmlDocument()
            stream = Nothing
            Try
                CodeExtractor.Logger.Initialize(pageInfo.Title, ResourceLookup.GetString(Nothing, Nothing, 1348463373, 5), ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8))
                CodeExtractor.Logger.WriteLogFile(String.Format(OutlinePrinter.DecodeString(8, Nothing, 2027929981), fileName))
                stream = New IsolatedStorageFileStream(fileName, FileMode.Open, FileAccess.Read, store)
                CodeExtractor.Logger.WriteLogFile(String.Format(OutlinePrinter.DecodeString(6, Nothing, 2027929878)))
                document.Load(stream)
            Catch ex As Exception
                MsgBox(SourceCodeRenderer.LookupString(1345249589, 11L, 6), MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, CodeExtractor.OutputFolder)
                ' Runs on the same fresh document whose Load failed. ReplaceNode then tries to
                ' graft a node for a key derived from fileName into it.
                ReplaceNode(OutlinePrinter.DecodeString(3, fileName, 2027933474), document)
            Finally
                ' Closes the stream on both the success and failure paths.
                If stream IsNot Nothing Then
                    TryCast(stream, IsolatedStorageFileStream).Close()
                    stream.Dispose()
                End If
            End Try
            Return document
        End Function

        ''' <summary>
        ''' Replaces one keyed node under a fixed parent in document with a deep copy of the
        ''' matching node from a companion XML file stored under basePath. If the parent or a node
        ''' is missing, the DOM call throws, the exception is reported, and the document is left
        ''' with the steps completed so far.
        ''' </summary>
        Friend Sub ReplaceNode(ByVal key As String, ByRef document As XmlDocument)
            Dim importedNode As XmlNode = Nothing
            Dim parentNode As XmlNode = Nothing
            Dim newNode As XmlNode = Nothing
            Dim oldNode As XmlNode = Nothing
            Dim stream As IsolatedStorageFileStream
            Dim procName As String = ResourceLookup.GetString(Nothing, Nothing, 1348464060, 8)
            Dim sourceDocument As XmlDocument = New XmlDocument()
            stream = Nothing
            Try
                CodeExtractor.Logger.Initialize(pageInfo.Title, SourceCodeRenderer.LookupString(1345249425, 5L, 3), ResourceLookup.GetString(Nothing, Nothing, 1348464053, 1))
                ' The companion file has a fixed name under basePath and is read fully, then
                ' closed, before document is touched.
                stream = New IsolatedStorageFileStream(Path.Combine(basePath, SourceCodeRenderer.LookupString(1345249435, 9L, 5)), FileMode.Open, FileAccess.Read, store)
                sourceDocument.Load(stream)
                stream.Close()
                stream.Dispose()
                newNode = sourceDocument.SelectSingleNode(String.Format(PreviewPresenter.LookupString(1270824202, 2, "@"c), key))
                oldNode = document.SelectSingleNode(String.Format(PreviewPresenter.LookupString(1270824204, 4, "ò"c), key))
                parentNode = document.SelectSingleNode(PreviewPresenter.LookupString(1270824220, 5, ChrW(15)))
                ' The old node is removed before the copy is appended, so the replacement always
                ' becomes the parent's last child instead of keeping the old position.
                parentNode.RemoveChild(oldNode)
                ' ImportNode with True makes a deep copy owned by document. Appending a node that
                ' still belongs to sourceDocument would throw.
                importedNode = document.ImportNode(newNode, True)
                parentNode.AppendChild(importedNode)
                sourceDocument = Nothing
            Catch ex As Exception
                If stream IsNot Nothing Then stream.Dispose()
                CodeExtractor.ShowError(ex, procName)
            End Try
        End Sub

        ''' <summary>
        ''' Black, for what prints without colour (the key pair's XOR less 14 is 0); 3 gives the grey
        ''' that a reset line colour starts from.
        ''' </summary>
        Friend Shared Function GetColor(ByVal key1 As Integer, ByVal key2 As Integer) As System.Drawing.Color
            ' For example, key1 = 16 and key2 = 1 give 17 - 14 = 3 and so Gray, while key1 = 5 and
            ' key2 = 11 give 14 - 14 = 0 and so Black.
            Select Case (key1 Xor key2) - 14
                Case 3
                    Return System.Drawing.Color.Gray
                Case Else
                    Return System.Drawing.Color.Black
            End Select
        End Function

        ''' <summary>
        ''' key1 and key2 are not used. fileName must hold a String at run time, or DirectCast
        ''' throws InvalidCastException. FileLen returns the size in bytes of that file on disk, not
        ''' in the store.
        ''' </summary>
        Friend Shared Function GetFileLength(Of T0 As Class)(ByVal fileName As T0, ByVal key1 As Integer, ByVal key2 As Integer) As Long
            Return FileLen(DirectCast(CObj(fileName), String))
        End Function

        ''' <summary>
        ''' The element of instance at the arguments, found at run time as instance(arguments).
        ''' </summary>
        Friend Shared Function GetIndexedValue(Of T0)(ByVal instance As T0, ByVal arguments As Object(), ByVal argumentNames As String(), ByVal key1 As Char, ByVal key2 As Integer) As Object
            ' key1 and key2 are not used. argumentNames names the trailing entries of arguments,
            ' so they bind as named arguments.
            Return Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateIndexGet(instance, arguments, argumentNames)
        End Function

    End Class
End Namespace
