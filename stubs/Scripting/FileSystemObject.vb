' Stand-in for the Windows COM class Scripting.FileSystemObject, which is not to be had here.
' CreateObject("Scripting.FileSystemObject") finds it by its ProgId when this assembly sits
' beside the program. Only the members that FenriZa calls are here.
<Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    Public Function GetFolder(ByVal FolderPath As String) As Folder
        Return New Folder(FolderPath)
    End Function
End Class

Public Class Folder
    Private ReadOnly m_Path As String

    Friend Sub New(ByVal FolderPath As String)
        m_Path = FolderPath
    End Sub

    ''' <summary>
    ''' The total bytes of all files under the folder, subfolders included.
    ''' </summary>
    Public ReadOnly Property Size() As Long
        Get
            Dim total As Long
            For Each f As IO.FileInfo In New IO.DirectoryInfo(m_Path).GetFiles("*", IO.SearchOption.AllDirectories)
                total += f.Length
            Next
            Return total
        End Get
    End Property
End Class
