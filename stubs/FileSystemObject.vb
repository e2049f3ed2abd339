' Stand-in for the Windows COM component Scripting.FileSystemObject, which Mono lacks. It carries
' the component's ProgId so that CreateObject("Scripting.FileSystemObject") creates it, and holds
' only the members that Form1 calls, done over System.IO.
<Runtime.InteropServices.ProgId("Scripting.FileSystemObject")> _
Public Class FileSystemObject

    Public Function FileExists(ByVal path As String) As Boolean
        Return IO.File.Exists(path)
    End Function

    Public Function FolderExists(ByVal path As String) As Boolean
        Return IO.Directory.Exists(path)
    End Function

    ''' <summary>Creates a folder. As in the component, a folder that already exists is an error.</summary>
    Public Function CreateFolder(ByVal path As String) As IO.DirectoryInfo
        If IO.Directory.Exists(path) Then Throw New IO.IOException("File already exists")
        Return IO.Directory.CreateDirectory(path)
    End Function

    ''' <summary>Opens a text file for reading (1) or appending (8).</summary>
    Public Function OpenTextFile(ByVal path As String, ByVal iomode As Integer) As TextStream
        If iomode = 8 Then Return New TextStream(New IO.StreamWriter(path, True))
        Return New TextStream(New IO.StreamReader(path))
    End Function

    Public Function CreateTextFile(ByVal path As String, ByVal overwrite As Boolean) As TextStream
        Return New TextStream(New IO.StreamWriter(New IO.FileStream(path, If(overwrite, IO.FileMode.Create, IO.FileMode.CreateNew))))
    End Function

End Class

''' <summary>A text file opened by FileSystemObject. Lines end in CR LF, as on Windows.</summary>
Public Class TextStream
    Private ReadOnly reader As IO.StreamReader
    Private ReadOnly writer As IO.StreamWriter

    Public Sub New(ByVal reader As IO.StreamReader)
        Me.reader = reader
    End Sub

    Public Sub New(ByVal writer As IO.StreamWriter)
        Me.writer = writer
        writer.NewLine = vbCrLf
    End Sub

    Public Function ReadLine() As String
        Return reader.ReadLine()
    End Function

    Public ReadOnly Property AtEndOfStream() As Boolean
        Get
            Return reader.EndOfStream
        End Get
    End Property

    Public Sub WriteLine(ByVal text As String)
        writer.WriteLine(text)
    End Sub

    Public Sub Close()
        If reader IsNot Nothing Then reader.Close()
        If writer IsNot Nothing Then writer.Close()
    End Sub

End Class
