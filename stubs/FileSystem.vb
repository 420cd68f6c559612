' Stand-in for Visual Basic's My.Computer.FileSystem where Mono's run-time gets it wrong: its
' DeleteFile(file, UIOption, RecycleOption) deletes a directory of that name and throws
' DirectoryNotFoundException for a file. DeleteFile deletes the file; the other members the wizard
' calls go to Visual Basic's own FileSystem.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

Namespace My

    Partial Friend Class MyComputer
        Private ReadOnly _fileSystem As New FileSystemStandIn

        Public Shadows ReadOnly Property FileSystem As FileSystemStandIn
            Get
                Return _fileSystem
            End Get
        End Property
    End Class

    Friend Class FileSystemStandIn

        ''' <summary>Deletes the file for good; nothing is shown and nothing goes to a recycle bin here.</summary>
        Public Sub DeleteFile(file As String, showUI As UIOption, recycle As RecycleOption)
            IO.File.Delete(file)
        End Sub

        Public Function FileExists(file As String) As Boolean
            Return FileIO.FileSystem.FileExists(file)
        End Function

        Public Function GetFileInfo(file As String) As FileInfo
            Return FileIO.FileSystem.GetFileInfo(file)
        End Function

        Public Sub WriteAllText(file As String, text As String, append As Boolean)
            FileIO.FileSystem.WriteAllText(file, text, append)
        End Sub

        Public Sub WriteAllText(file As String, text As String, append As Boolean, encoding As Encoding)
            FileIO.FileSystem.WriteAllText(file, text, append, encoding)
        End Sub

        Public ReadOnly Property Drives As ReadOnlyCollection(Of DriveInfo)
            Get
                Return FileIO.FileSystem.Drives
            End Get
        End Property
    End Class

End Namespace
