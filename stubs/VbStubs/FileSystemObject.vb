' Stand-in for the COM class Scripting.FileSystemObject (Windows Script Runtime), which has no COM here.
' CreateObject("Scripting.FileSystemObject") makes this class by its ProgId; the drive's serial number is the
' id of the filesystem that the path lies on.
Imports System.Runtime.InteropServices

Namespace Scripting
    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        ' The whole path stands for its drive: the filesystem is found from it.
        Public Function GetDriveName(Path As String) As String
            Return Path
        End Function

        Public Function GetDrive(DriveSpec As String) As Drive
            Return New Drive(DriveSpec)
        End Function
    End Class

    Public Class Drive
        Public ReadOnly SerialNumber As ULong

        Public Sub New(Path As String)
            Dim info As Mono.Unix.Native.Statvfs
            If Mono.Unix.Native.Syscall.statvfs(Path, info) <> 0 Then Throw New IO.DriveNotFoundException(Path)
            SerialNumber = info.f_fsid
        End Sub
    End Class
End Namespace
