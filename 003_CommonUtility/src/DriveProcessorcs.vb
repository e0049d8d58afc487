' Picks a place to store files: GetDriveFreeSpace asks GetDrivesInfoOrdered for ready fixed or
' removable drives sorted by free space, then returns either the temp folder or the root of the
' roomiest drive. The temp path is the fallback when no drives come back.
Imports System.IO

Public Module DriveProcessorcs

    Private projectName As String = ProjectInfoManger.AppInfo.ProductName

    ''' <summary>
    '''获取系统磁盘
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDrivesInfoOrdered() As List(Of DriveInfo)

        Dim allDrives = DriveInfo.GetDrives
        If allDrives Is Nothing Then
            Return Nothing
        End If

        Dim ListDrive As New List(Of DriveInfo)
        For Each driveInfo As DriveInfo In allDrives
            If driveInfo IsNot Nothing Then
                If driveInfo.IsReady Then
                    If driveInfo.DriveType = IO.DriveType.Fixed OrElse driveInfo.DriveType = IO.DriveType.Removable Then
                        ListDrive.Add(driveInfo)
                    End If
                End If
            End If
        Next
        ' Sorts in descending order: a drive with less free space compares as greater, so the
        ' drive with the most free space comes first.
        ListDrive.Sort(
        Function(x, y)
            If x Is Nothing OrElse y Is Nothing Then
                Throw New ArgumentNullException()
            End If
            If x.AvailableFreeSpace < y.AvailableFreeSpace Then
                Return 1
            ElseIf x.AvailableFreeSpace <= y.AvailableFreeSpace Then
                Return 0
            Else
                Return -1
            End If
        End Function)

        Return ListDrive
    End Function

    Public Function GetDriveFreeSpace() As String
        Dim DefaultDriveDesc = IO.Path.GetTempPath

        Dim drives = GetDrivesInfoOrdered()
        Dim noDrives = drives Is Nothing
        If Not noDrives Then
            For Each driveInfo In drives
                If driveInfo IsNot Nothing Then
                    ' Only the first non-null drive is examined, since both branches return: with
                    ' D: at 100 GB, C: at 50 GB and temp C:\Temp\, D: is first, so "D:\" is
                    ' returned; if C: led, the temp path would be.
                    If Not String.IsNullOrEmpty(driveInfo.Name) AndAlso
                       Not String.IsNullOrEmpty(DefaultDriveDesc) AndAlso
                       driveInfo.Name(0) = DefaultDriveDesc(0) Then
                        Return DefaultDriveDesc
                    End If

                    Dim rootPath As String = driveInfo.RootDirectory.FullName
                    Try
                        Return rootPath
                    Catch ex As Exception
                    End Try
                End If
            Next
        End If

        Return DefaultDriveDesc
    End Function

End Module
