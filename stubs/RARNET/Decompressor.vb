' Stand-in for the RAR unpacking library that Form1 imports (RARNET.UnRar.Decompressor), which
' can't be had here. It holds only the members Form1 uses and hands the reading and writing of
' the archive to the NuGet package SharpCompress.
Imports SharpCompress.Archives.Rar

Namespace UnRar

    Public Class Decompressor

        ' A handler of Unpacking sets the disposition to Cancel (-1) to stop the extraction.
        Public Enum RarDisposition
            Cancel = -1
        End Enum

        Public Class RAREntry
            ' The entry's name inside the archive, folders included.
            Public FileName As String
            Public UnpSize As Long
            ' Modification time in MS-DOS form: date in the high 16 bits, time in the low 16.
            Public FileTime As UInteger
        End Class

        Public Class ArchiveHeader
            Public CmtBuf As String = ""
        End Class

        Public Event OnUnpack(ByVal r As RAREntry)
        Public Shared Event Unpacking(ByVal TotalFileSize As Long, ByVal CurrentFileSize As Long, ByRef bDisposition As RarDisposition)

        Public RARFiles As New List(Of RAREntry)
        Public TotalArchiveSize As Long
        Public RARHeader As New ArchiveHeader

        Private ReadOnly archivePath As String

        Public Sub New(ByVal archivePath As String)
            Me.archivePath = archivePath
            Using archive As RarArchive = RarArchive.Open(archivePath, Nothing)
                For Each entry As RarArchiveEntry In archive.Entries
                    ' The MS-DOS form holds the years 1980 to 2107; a time outside them, or none, gives
                    ' 1980-01-01.
                    Dim t As Date = If(entry.LastModifiedTime, Date.MinValue)
                    If t.Year < 1980 OrElse t.Year > 2107 Then t = New Date(1980, 1, 1)
                    Dim r As New RAREntry
                    r.FileName = entry.Key
                    r.UnpSize = entry.Size
                    r.FileTime = CUInt(CLng(t.Year - 1980) << 25 Or t.Month << 21 Or t.Day << 16 Or t.Hour << 11 Or t.Minute << 5 Or t.Second \ 2)
                    RARFiles.Add(r)
                Next
                ' SharpCompress reads a RAR 5 comment while it lists the entries.
                RARHeader.CmtBuf = If(archive.Volumes.First().Comment, "")
            End Using
            TotalArchiveSize = New FileInfo(archivePath).Length
        End Sub

        Public Sub UnPack(ByVal entryName As String, ByVal destinationFile As String)
            If destinationFile = "" Then Exit Sub
            Extract(Function(key) If(key = entryName, destinationFile, Nothing))
        End Sub

        Public Sub UnPack(ByVal entryNames() As String, ByVal destinationFolder As String)
            If destinationFolder = "" Then Exit Sub
            Extract(Function(key) If(entryNames.Contains(key), Path.Combine(destinationFolder, key), Nothing))
        End Sub

        Public Sub UnPackAll(ByVal destinationFolder As String)
            If destinationFolder = "" Then Exit Sub
            Extract(Function(key) Path.Combine(destinationFolder, key))
        End Sub

        ' Writes each entry that target gives a path for, in archive order, until a handler of
        ' Unpacking cancels.
        Private Sub Extract(ByVal target As Func(Of String, String))
            Using archive As RarArchive = RarArchive.Open(archivePath, Nothing)
                Dim i As Integer = 0
                For Each entry As RarArchiveEntry In archive.Entries
                    Dim destination As String = target(entry.Key)
                    If destination IsNot Nothing Then
                        If entry.IsDirectory Then
                            Directory.CreateDirectory(destination)
                        Else
                            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(destination)))
                            If Not Write(entry, destination) Then Exit Sub
                        End If
                        RaiseEvent OnUnpack(RARFiles(i))
                    End If
                    i += 1
                Next
            End Using
        End Sub

        Private Shared Function Write(ByVal entry As RarArchiveEntry, ByVal destination As String) As Boolean
            Dim disposition As RarDisposition = 0
            Dim buffer(65535) As Byte
            Dim written As Long = 0
            Using source As Stream = entry.OpenEntryStream(), output As FileStream = File.Create(destination)
                Do
                    Dim count As Integer = source.Read(buffer, 0, buffer.Length)
                    If count = 0 Then Return True
                    output.Write(buffer, 0, count)
                    written += count
                    RaiseEvent Unpacking(entry.Size, written, disposition)
                    If disposition = RarDisposition.Cancel Then Return False
                Loop
            End Using
        End Function

    End Class

End Namespace
