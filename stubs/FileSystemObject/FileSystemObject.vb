' Stand-in for the COM component Scripting.FileSystemObject, which cannot be had here: only the
' members the library calls. A drive is the file system that holds a path, named by its mount
' point; its serial number is that file system's own id (statvfs's f_fsid).
Imports System.Runtime.InteropServices
Imports Mono.Unix.Native

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    ''' <summary>The drive part of a path: the mount point of the file system that holds it.</summary>
    Public Function GetDriveName(ByVal path As String) As String
        Dim current = IO.Path.GetFullPath(path)
        If current <> "/" Then current = current.TrimEnd("/"c)
        Dim device = DeviceOf(current)
        Do
            Dim parent = IO.Directory.GetParent(current)
            If parent Is Nothing OrElse DeviceOf(parent.FullName) <> device Then Return current
            current = parent.FullName
        Loop
    End Function

    Public Function GetDrive(ByVal driveName As String) As Drive
        Return New Drive(driveName)
    End Function

    Private Shared Function DeviceOf(ByVal path As String) As ULong
        Dim st As Stat
        If Syscall.stat(path, st) <> 0 Then Throw New IO.IOException("Cannot read " & path & ": " & Stdlib.GetLastError().ToString())
        Return st.st_dev
    End Function
End Class

Public Class Drive
    Private ReadOnly root As String

    Friend Sub New(ByVal driveName As String)
        root = driveName
    End Sub

    Public ReadOnly Property IsReady As Boolean
        Get
            Return IO.Directory.Exists(root)
        End Get
    End Property

    ''' <summary>The low 32 bits of the file system id, as a volume serial number is.</summary>
    Public ReadOnly Property SerialNumber As Integer
        Get
            Dim fs As Statvfs
            If Syscall.statvfs(root, fs) <> 0 Then Throw New IO.IOException("Cannot read " & root & ": " & Stdlib.GetLastError().ToString())
            Return BitConverter.ToInt32(BitConverter.GetBytes(fs.f_fsid), 0)
        End Get
    End Property
End Class
