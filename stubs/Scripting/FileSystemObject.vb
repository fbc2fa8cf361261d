' Stands in for the Windows scripting runtime's FileSystemObject ("scripting.filesystemobject"),
' made by CreateObject through its ProgId: only GetDrive.
Imports System.Runtime.InteropServices

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    ''' <summary>
    ''' Every drive letter stands for this machine's root file system.
    ''' </summary>
    Public Function GetDrive(ByVal DriveSpec As String) As Drive
        Return New Drive
    End Function
End Class
