''' <summary>
''' The data a drag of entries out of the list hands on. Each entry is extracted to its temp path
''' the first time a drop target reads the FileDrop data, so the target receives real files.
''' </summary>
Public Class ShellDataObject
    Inherits DataObject

    Private ReadOnly d As RARNET.UnRar.Decompressor
    Private ReadOnly files() As String
    Private ReadOnly tmps() As String
    Private extracted As Boolean = False

    Public Sub New(ByVal d As RARNET.UnRar.Decompressor, ByVal files() As String, ByVal tmps() As String)
        Me.d = d
        Me.files = files
        Me.tmps = tmps
    End Sub

    Public Overrides Function GetData(ByVal format As String, ByVal autoConvert As Boolean) As Object
        If format = DataFormats.FileDrop AndAlso Not extracted Then
            extracted = True
            For i As Integer = 0 To files.Length - 1
                d.UnPack(files(i), tmps(i))
            Next
        End If
        Return MyBase.GetData(format, autoConvert)
    End Function

End Class
