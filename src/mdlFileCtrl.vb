Imports System.IO

Module mdlFileCtrl

    Private Const GENERIC_READ As Integer = &H80000000
    Private Const FILE_SHARE_READ As Integer = 1
    Private Const FILE_SHARE_WRITE As Integer = 2
    Private Const OPEN_EXISTING As Integer = 3
    Private Const IOCTL_STORAGE_EJECT_MEDIA As Integer = &H2D4808

    ''' <summary>
    ''' The ANSI entry point is used, so the device path is marshalled as an ANSI string.
    ''' </summary>
    Private Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As IntPtr) As IntPtr
    Private Declare Function DeviceIoControl Lib "kernel32" (ByVal hDevice As IntPtr, ByVal dwIoControlCode As Integer, ByVal lpInBuffer As IntPtr, ByVal nInBufferSize As Integer, ByVal lpOutBuffer As IntPtr, ByVal nOutBufferSize As Integer, ByRef lpBytesReturned As Integer, ByVal lpOverlapped As IntPtr) As Boolean
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Boolean
    Private Declare Function statvfs Lib "libc" (ByVal path As String, ByVal buf As Byte()) As Integer

    '----------------------------------------------------------------
    '   アプリケーションのフォルダ（区切り文字で終わる）
    '----------------------------------------------------------------
    Public Function PuFncAppPath() As String
        ' StartupPath has no trailing separator, so one is appended and callers can join a file
        ' name directly.
        Return System.Windows.Forms.Application.StartupPath & Path.DirectorySeparatorChar
    End Function

    Public Sub PuSubMkDir(ByVal pPath As String)
        ' Backslashes become the platform separator, so Windows-style paths also work on Unix.
        ' CreateDirectory also creates every missing parent and does nothing if the folder already
        ' exists.
        Directory.CreateDirectory(pPath.Replace("\"c, Path.DirectorySeparatorChar))
    End Sub

    '----------------------------------------------------------------
    '   フォルダとその中身をすべて削除
    '----------------------------------------------------------------
    Public Sub PuSubDlDir(ByVal pPath As String)
        ' The recursive flag removes the contents too. Directory.Delete throws if the folder does
        ' not exist.
        Directory.Delete(pPath.Replace("\"c, Path.DirectorySeparatorChar), True)
    End Sub

    Public Function PuFncFileExist(ByVal pPath As String) As Boolean
        ' File.Exists returns False rather than throwing for a folder path, for Nothing or empty
        ' input, and when access is denied.
        Return File.Exists(pPath)
    End Function

    Public Function PuFncDirExist(ByVal pPath As String) As Boolean
        Return Directory.Exists(pPath)
    End Function

    '----------------------------------------------------------------
    '   pPath を含むドライブの容量(バイト)　pKind 1:全容量 2:空き容量
    '----------------------------------------------------------------
    Public Function PuFncGetDrvFree(ByVal pPath As String, ByVal pKind As Integer) As Long
        ' Mono's DriveInfo knows only the root file system on Linux, so there libc's statvfs
        ' measures the file system that holds pPath (f_frsize at 8, f_blocks at 16, f_bavail at 32).
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' 112 bytes is the size of struct statvfs on 64-bit Linux, which the offsets below
            ' assume.
            Dim bytStat(111) As Byte
            statvfs(pPath.Replace("\"c, Path.DirectorySeparatorChar), bytStat)
            ' The block size is multiplied by a block count. For example, an f_frsize of 4096 and
            ' an f_blocks of 1000000 give 4096000000. Any pKind other than 1 reads f_bavail, the
            ' blocks free to unprivileged users.
            Return BitConverter.ToInt64(bytStat, 8) * BitConverter.ToInt64(bytStat, If(pKind = 1, 16, 32))
        End If

        ' GetFullPath resolves a relative pPath against the current directory, so GetPathRoot
        ' yields a root such as "C:\" for DriveInfo.
        Dim drv As New DriveInfo(Path.GetPathRoot(Path.GetFullPath(pPath)))
        If pKind = 1 Then
            Return drv.TotalSize
        Else
            ' Any pKind other than 1 lands here. AvailableFreeSpace honours per-user quotas,
            ' unlike TotalFreeSpace.
            Return drv.AvailableFreeSpace
        End If
    End Function

    '----------------------------------------------------------------
    '   SDカードのイジェクト　pDrive: "E:"
    '----------------------------------------------------------------
    Public Sub Eject(ByVal pDrive As String)
        ' The "\\.\E:" form opens the volume device itself. Sharing both read and write lets the
        ' open succeed while other handles are open on the drive.
        Dim hDrv As IntPtr = CreateFile("\\.\" & pDrive, GENERIC_READ, FILE_SHARE_READ Or FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
        Dim intBytesReturned As Integer

        DeviceIoControl(hDrv, IOCTL_STORAGE_EJECT_MEDIA, IntPtr.Zero, 0, IntPtr.Zero, 0, intBytesReturned, IntPtr.Zero)
        CloseHandle(hDrv)
    End Sub

End Module
