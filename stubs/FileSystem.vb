' Stand-in for My.Computer.FileSystem (the Visual Basic runtime's FileSystemProxy), for the members
' the add-in calls. Under Mono, GetDirectories answers with "/" between folders, while the add-in
' cuts each folder's name after the last "\"; so GetDirectories answers with "\" as on Windows. The
' other members pass through to the Visual Basic runtime.
Imports System.Collections.ObjectModel
Imports Microsoft.VisualBasic.FileIO

Namespace Stubs

    Public Class FileSystemProxy

        Public Function GetDirectories(directory As String, searchType As SearchOption) As ReadOnlyCollection(Of String)
            Return New ReadOnlyCollection(Of String)(FileSystem.GetDirectories(directory, searchType).Select(Function(folder) folder.Replace("/"c, "\"c)).ToList())
        End Function

        Public Function GetFiles(directory As String) As ReadOnlyCollection(Of String)
            Return FileSystem.GetFiles(directory)
        End Function

        Public Function GetName(path As String) As String
            Return FileSystem.GetName(path)
        End Function

        Public Sub RenameDirectory(directory As String, newName As String)
            FileSystem.RenameDirectory(directory, newName)
        End Sub

    End Class

End Namespace
