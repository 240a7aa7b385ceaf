' Plain stand-in for the Windows shell's COM class Shell.Application (Interop.Shell32), which can't
' be had here: only the members the archive's files use. CreateObject("Shell.Application") finds
' ShellClass by its ProgId; copying a zip's items into a folder unzips it for real.
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices

Public Interface IShellDispatch2
    Function [NameSpace](vDir As Object) As Folder
End Interface

<ProgId("Shell.Application")>
Public Class ShellClass
    Implements IShellDispatch2

    ' A folder or a zip file; Nothing when the path does not exist, as in the shell.
    Public Function [NameSpace](vDir As Object) As Folder Implements IShellDispatch2.NameSpace
        Dim pateka As String = CStr(vDir)
        If Directory.Exists(pateka) OrElse File.Exists(pateka) Then Return New Folder(pateka)
        Return Nothing
    End Function
End Class

Public Class Folder
    Private ReadOnly Pateka As String
    Friend Sub New(wPateka As String)
        Pateka = wPateka
    End Sub

    Public Function Items() As FolderItems
        Return New FolderItems(Pateka)
    End Function

    ' Items of a zip file: every entry is unzipped into this folder, sub-folders kept and files
    ' already there replaced (the shell would ask first). It is done when the call returns.
    Public Sub CopyHere(vItem As Object)
        Using zip As ZipArchive = ZipFile.OpenRead(DirectCast(vItem, FolderItems).Pateka)
            For Each stavka As ZipArchiveEntry In zip.Entries
                Dim cel As String = Path.Combine(Pateka, stavka.FullName)
                Directory.CreateDirectory(Path.GetDirectoryName(cel))
                If stavka.Name <> "" Then stavka.ExtractToFile(cel, True)
            Next
        End Using
    End Sub
End Class

Public Class FolderItems
    Friend ReadOnly Pateka As String
    Friend Sub New(wPateka As String)
        Pateka = wPateka
    End Sub
End Class
