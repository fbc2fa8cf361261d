' Stands in for the Windows scripting runtime's Drive: only SerialNumber, read from this machine's
' root file system.
Imports System.Runtime.InteropServices

Public Class Drive
    ' statfs(2) fills a struct statfs; on 64-bit Linux its f_fsid starts at byte 56.
    <DllImport("libc", SetLastError:=True)>
    Private Shared Function statfs(ByVal Path As String, ByVal Buf As Byte()) As Integer
    End Function

    ''' <summary>
    ''' The first word of the file system id of "/" (the ID that `stat -f /` prints).
    ''' </summary>
    Public ReadOnly Property SerialNumber As Integer
        Get
            Dim Buf(119) As Byte
            If statfs("/", Buf) <> 0 Then Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error)
            Return BitConverter.ToInt32(Buf, 56)
        End Get
    End Property
End Class
