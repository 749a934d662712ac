' Stand-in for the Scripting runtime (this machine has no COM): FileSystemObject, File, Folder,
' TextStream and Dictionary, doing their work with System.IO and a keyed list.

Public Enum IOMode
    ForReading = 1
    ForWriting = 2
    ForAppending = 8
End Enum

Public Enum CompareMethod
    BinaryCompare = 0
    TextCompare = 1
    DatabaseCompare = 2
End Enum

Public Class FileSystemObject
    ''' <summary>
    ''' Whether the file is there. As on Windows a name that differs only in case counts: Mono's
    ''' MONO_IOMAP maps case when a file is opened but not in File.Exists, so an open decides.
    ''' </summary>
    Public Function FileExists(ByVal FileSpec As String) As Boolean
        If IO.File.Exists(FileSpec) Then Return True
        Try
            IO.File.Open(FileSpec, FileMode.Open, FileAccess.Read, FileShare.ReadWrite).Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function FolderExists(ByVal FolderSpec As String) As Boolean
        Return Directory.Exists(FolderSpec)
    End Function

    Public Function CreateFolder(ByVal Path As String) As Folder
        If Directory.Exists(Path) Then Throw New IOException("File already exists: " & Path)
        ' The Scripting runtime's CreateFolder fails with "Path not found" when the parent folder
        ' is missing, but Directory.CreateDirectory in this stub also creates every missing
        ' parent.
        Return New Folder(Directory.CreateDirectory(Path).FullName)
    End Function

    Public Function GetFile(ByVal FilePath As String) As File
        If Not IO.File.Exists(FilePath) Then Throw New FileNotFoundException("File not found", FilePath)
        Return New File(IO.Path.GetFullPath(FilePath))
    End Function

    Public Function GetFolder(ByVal FolderPath As String) As Folder
        If Not Directory.Exists(FolderPath) Then Throw New DirectoryNotFoundException("Path not found: " & FolderPath)
        Return New Folder(IO.Path.GetFullPath(FolderPath))
    End Function

    Public Function GetFileName(ByVal Path As String) As String
        Return IO.Path.GetFileName(Path.TrimEnd("\"c, "/"c))
    End Function

    ''' <summary>The file's version, or "" when it has none, as the Scripting runtime gives it.</summary>
    Public Function GetFileVersion(ByVal FileName As String) As String
        If Not IO.File.Exists(FileName) Then Return ""
        Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(IO.Path.GetFullPath(FileName))
        Return If(info.FileVersion, "")
    End Function

    Public Sub DeleteFile(ByVal FileSpec As String, Optional ByVal Force As Boolean = False)
        ' The Scripting runtime accepts wildcards in the last part of FileSpec; this stub only
        ' deletes one file named exactly.
        If Not IO.File.Exists(FileSpec) Then Throw New FileNotFoundException("File not found", FileSpec)
        If Force Then IO.File.SetAttributes(FileSpec, FileAttributes.Normal)
        IO.File.Delete(FileSpec)
    End Sub

    Public Sub DeleteFolder(ByVal FolderSpec As String, Optional ByVal Force As Boolean = False)
        ' Force is ignored in this stub and the whole tree is deleted. In the Scripting runtime,
        ' Force is what allows read-only contents to be deleted, and wildcards are accepted in the
        ' last part of the path.
        Directory.Delete(FolderSpec, True)
    End Sub

    Public Sub CopyFile(ByVal Source As String, ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
        ' The Scripting runtime also copies every file matching wildcards in Source; this stub
        ' copies one file only.
        If Destination.EndsWith("\") Or Destination.EndsWith("/") Then Destination &= IO.Path.GetFileName(Source)
        IO.File.Copy(Source, Destination, OverWriteFiles)
    End Sub

    Public Function CreateTextFile(ByVal FileName As String, Optional ByVal Overwrite As Boolean = True, Optional ByVal Unicode As Boolean = False) As TextStream
        If Not Overwrite And IO.File.Exists(FileName) Then Throw New IOException("File already exists: " & FileName)
        ' Shared, because a stream the caller drops is not closed at once as a released COM object is.
        Dim stream As New FileStream(FileName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
        Return New TextStream(New StreamWriter(stream, If(Unicode, Text.Encoding.Unicode, Text.Encoding.Default)))
    End Function

    Public Function OpenTextFile(ByVal FileName As String, Optional ByVal IOMode As IOMode = IOMode.ForReading, Optional ByVal Create As Boolean = False, Optional ByVal Format As Integer = 0) As TextStream
        ' When reading, this stub ignores Format and Create and takes the encoding from a
        ' byte-order mark, falling back to the system default. The Scripting runtime reads as
        ' Format says.
        If IOMode = IOMode.ForReading Then Return New TextStream(New StreamReader(FileName, Text.Encoding.Default, True))
        Dim encoding As Text.Encoding = If(Format = -1, Text.Encoding.Unicode, Text.Encoding.Default)
        If Not Create And Not IO.File.Exists(FileName) Then Throw New FileNotFoundException("File not found", FileName)
        Dim stream As New FileStream(FileName, If(IOMode = IOMode.ForAppending, FileMode.Append, FileMode.Create), FileAccess.Write, FileShare.ReadWrite)
        Return New TextStream(New StreamWriter(stream, encoding))
    End Function
End Class

Public Class File
    Private ReadOnly mPath As String

    Friend Sub New(ByVal sPath As String)
        mPath = sPath
    End Sub

    Public ReadOnly Property Path() As String
        Get
            Return mPath
        End Get
    End Property

    ''' <summary>The shell's type name, as Windows shows it: "XML Document" for .xml.</summary>
    Public ReadOnly Property Type() As String
        Get
            Dim sExt As String = IO.Path.GetExtension(mPath).TrimStart("."c).ToUpperInvariant()
            Select Case sExt
                Case "XML" : Return "XML Document"
                Case "HTM", "HTML" : Return "HTML Document"
                Case "TXT" : Return "Text Document"
                Case "" : Return "File"
                Case Else : Return sExt & " File"
            End Select
        End Get
    End Property

    ''' <summary>The file's attribute bits as the Scripting runtime numbers them (1 read-only, 32 archive).</summary>
    Public ReadOnly Property Attributes() As Integer
        Get
            Return CInt(IO.File.GetAttributes(mPath)) And &H27
        End Get
    End Property

    Public ReadOnly Property ParentFolder() As Folder
        Get
            Return New Folder(IO.Path.GetDirectoryName(mPath))
        End Get
    End Property

    ''' <summary>Copies the file; a destination that ends in a separator is a folder to copy into.</summary>
    Public Sub Copy(ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
        Call New FileSystemObject().CopyFile(mPath, Destination, OverWriteFiles)
    End Sub

    Public Sub Delete(Optional ByVal Force As Boolean = False)
        Call New FileSystemObject().DeleteFile(mPath, Force)
    End Sub
End Class

Public Class Folder
    Private ReadOnly mPath As String

    Friend Sub New(ByVal sPath As String)
        mPath = sPath
    End Sub

    Public ReadOnly Property Path() As String
        Get
            Return mPath
        End Get
    End Property

    Public ReadOnly Property Files() As IEnumerable
        Get
            Return Directory.GetFiles(mPath).Select(Function(f) New File(f)).ToList()
        End Get
    End Property
End Class

Public Class TextStream
    Private ReadOnly mReader As TextReader
    Private ReadOnly mWriter As TextWriter

    Friend Sub New(ByVal oReader As TextReader)
        mReader = oReader
    End Sub

    Friend Sub New(ByVal oWriter As TextWriter)
        mWriter = oWriter
    End Sub

    Public ReadOnly Property AtEndOfStream() As Boolean
        Get
            Return mReader.Peek() < 0
        End Get
    End Property

    Public Function ReadAll() As String
        Return mReader.ReadToEnd()
    End Function

    Public Function ReadLine() As String
        Return mReader.ReadLine()
    End Function

    Public Sub Write(ByVal Text As String)
        mWriter.Write(Text)
    End Sub

    ''' <summary>Lines end in CR LF, as on Windows.</summary>
    Public Sub WriteLine(Optional ByVal Text As String = "")
        mWriter.Write(Text & vbCrLf)
    End Sub

    Public Sub Close()
        If mReader IsNot Nothing Then mReader.Close()
        If mWriter IsNot Nothing Then mWriter.Close()
    End Sub
End Class

''' <summary>Keys in the order they were added; TextCompare makes keys match whatever their case.</summary>
Public Class Dictionary
    Private mItems As New Specialized.OrderedDictionary()
    Private mCompareMode As CompareMethod = CompareMethod.BinaryCompare

    Public Property CompareMode() As CompareMethod
        Get
            Return mCompareMode
        End Get
        Set(ByVal value As CompareMethod)
            If mItems.Count > 0 Then Throw New InvalidOperationException("The dictionary is not empty.")
            mCompareMode = value
            mItems = New Specialized.OrderedDictionary(If(value = CompareMethod.BinaryCompare, StringComparer.Ordinal, StringComparer.OrdinalIgnoreCase))
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Public Sub Add(ByVal Key As Object, ByVal Item As Object)
        mItems.Add(Key, Item)
    End Sub

    Public Function Exists(ByVal Key As Object) As Boolean
        Return mItems.Contains(Key)
    End Function

    ''' <summary>Reading a missing key adds it with an empty item, as the Scripting runtime does.</summary>
    Default Public Property Item(ByVal Key As Object) As Object
        Get
            If Not mItems.Contains(Key) Then mItems.Add(Key, Nothing)
            Return mItems(Key)
        End Get
        Set(ByVal value As Object)
            mItems(Key) = value
        End Set
    End Property

    Public Function Items() As Object()
        Dim arr(mItems.Count - 1) As Object
        mItems.Values.CopyTo(arr, 0)
        Return arr
    End Function

    Public Sub RemoveAll()
        mItems.Clear()
    End Sub
End Class
