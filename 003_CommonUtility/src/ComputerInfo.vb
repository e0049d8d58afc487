' Collects hardware and environment details of the local machine, mostly by querying WMI classes
' through System.Management and partly through Environment and DriveInfo. A single lazily created
' instance, reached through Instance, runs the private probes once in its constructor and keeps
' their results in public string fields, so those values describe the machine as it was at first
' access. The shared helpers query again on every call and need no instance. Most probes swallow
' exceptions and return a placeholder such as "None" or "CPU Name", so callers usually get a
' string rather than an error.
Imports System.Management
Imports System.Net
Imports System.IO


''' <summary>
''' 硬件信息
''' </summary>
Public Class ComputerInfo

#Region " CPUID,硬盘序列号等获取 "

    ''' <summary>
    ''' Each field is set once by the private constructor from its matching probe and holds "None"
    ''' when that probe's query threw.
    ''' </summary>
    Public CpuID As String
    Public MacAddress As String
    Public DiskID As String
    Public IpAddress As String
    Public LoginUserName As String
    Public ComputerName As String
    Public SystemType As String
    ''' <summary>
    ''' Holds bytes integer-divided by 1024 twice with no unit suffix, e.g. 8,589,934,592 bytes
    ''' gives "8192".
    ''' </summary>
    Public TotalPhysicalMemory As String '单位M


    ''' <summary>
    ''' Private so that only Instance can build the object; the probes share no state, so their
    ''' order here does not change any result.
    ''' </summary>
    Private Sub New()
        Me.CpuID = Me.GetCpuId()
        Me.MacAddress = Me.GetMacAddress()
        Me.DiskID = Me.GetDiskId()
        Me.IpAddress = Me.GetIpAddress()
        Me.LoginUserName = Me.GetLoginUserName()
        Me.SystemType = Me.GetSystemType()
        Me.TotalPhysicalMemory = Me.GetTotalPhysicalMemory()
        Me.ComputerName = Me.GetComputerName()
    End Sub
    ''' <summary>
    ''' 获取本机所有的IP地址
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetAllIPAddress() As String()
        ' ReDim to -1 makes an empty array, so a failed query returns a zero-length array rather
        ' than Nothing, which GetIPAddressMethod relies on when it checks Length.
        Dim IpList() As String
        Dim lst As ArrayList
        Dim arrIP() As String
        lst = New ArrayList
        ReDim IpList(-1)
        Try
            ' Connects to the default WMI namespace of this machine, addressed through its own DNS
            ' host name.
            Dim scope As New ManagementScope("\\" & System.Net.Dns.GetHostName())
            scope.Connect()

            ' Only IP-enabled adapters are read; each one's IpAddress array is flattened into the
            ' list in enumeration order, so IPv4 and IPv6 entries can be mixed.
            Dim query As New ObjectQuery("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IpEnabled = TRUE")
            Dim search As New ManagementObjectSearcher(scope, query)
            Dim count As Integer
            Dim i As Integer
            For Each mo As ManagementObject In search.Get()
                arrIP = CType(mo.Properties("IpAddress").Value, String())
                count = arrIP.Length - 1
                For i = 0 To count
                    Call lst.Add(arrIP(i))
                Next
            Next

            ' IpList is only replaced after the whole loop succeeds, so an exception part-way
            ' through discards every address already collected and the empty array is returned.
            IpList = CType(lst.ToArray(GetType(String)), String())
        Catch ex As Exception
        End Try
        GetAllIPAddress = IpList

        Exit Function
    End Function

    ''' <summary>
    ''' 计算机名
    ''' </summary>
    ''' <returns></returns>
    Private Function GetComputerName() As String
        Try
            ' Environment.MachineName throws when the name cannot be read, and that case yields
            ' "None".
            Return System.Environment.MachineName
        Catch
            Return "None"
        End Try
    End Function

    ''' <summary>
    ''' 获取操作系统登录用户名
    ''' </summary>
    ''' <returns></returns>
    Private Function GetLoginUser() As String
        Try
            ' GetEnvironmentVariable returns Nothing, not "None", when USERNAME is unset, because
            ' that case raises no exception.
            Return System.Environment.GetEnvironmentVariable("USERNAME")
        Catch
            Return "None"
        End Try

    End Function

    ''' <summary>
    ''' CPU 序列号
    ''' </summary>
    ''' <returns></returns>
    Private Function GetCpuId() As String
        Try
            Dim cpuInfo As String = ""

            Dim managerClass As New System.Management.ManagementClass("win32_processor") '使用Win32_Processor类来获取CPU信息
            Dim managerObj As System.Management.ManagementObjectCollection = managerClass.GetInstances()
            ' Each processor overwrites cpuInfo, so on a multi-socket machine the last instance's
            ' ProcessorId wins; no instances give an empty string, and a null ProcessorId throws
            ' and gives "None".
            For Each mo As System.Management.ManagementObject In managerObj
                cpuInfo = (mo.Properties("ProcessorId").Value.ToString())
            Next

            Return cpuInfo

        Catch

            Return "None"
        End Try
    End Function

    ''' <summary>
    ''' 获取CPU信息
    ''' </summary>
    ''' <returns>CPU信息</returns>
    Public Shared Function GetCPUName() As String
        Dim CPUName As String '获取CPU名

        Try
            Dim managerClass As New System.Management.ManagementClass("win32_processor") '使用Win32_Processor类来获取CPU信息
            Dim managerObj As System.Management.ManagementObjectCollection = managerClass.GetInstances()
            ' Returns the Name of the first processor enumerated; the "CPU Name" placeholder comes
            ' back when there are no instances or the query fails.
            For Each mo As System.Management.ManagementObject In managerObj
                CPUName = (mo("Name")).ToString()
                Return CPUName
            Next
            Return "CPU Name"
        Catch
            Return "CPU Name"
        End Try

    End Function

    ''' <summary>
    ''' 硬盘序列号
    ''' </summary>
    ''' <returns></returns>
    Private Function GetDiskId() As String
        Try
            Dim strHDID As String = ""
            Dim Searcher As New System.Management.ManagementClass("win32_DiskDrive")
            Dim MoCol As System.Management.ManagementObjectCollection = Searcher.GetInstances()
            ' The last disk enumerated wins; Convert.ToString turns a null SerialNumber into an
            ' empty string instead of throwing.
            For Each mo As System.Management.ManagementObject In MoCol
                strHDID = Convert.ToString(mo.Properties("SerialNumber").Value)
            Next
            Return strHDID
        Catch
            Return "None"
        End Try
    End Function

    ''' <summary>
    ''' 获取硬盘剩余空间
    ''' </summary>
    ''' <param name="aDrive"></param>
    ''' <returns></returns>
    Public Shared Function GetFreeDiscSpace(aDrive As String) As String
        Dim FreeSpace As String

        Dim DriveList() As DriveInfo = DriveInfo.GetDrives()
        Dim I As Integer = 0
        Dim DriveFound As Boolean
        Dim DriveFreeSpace As Long

        ' Drive names look like "C:\", so aDrive must have at least three characters, e.g. "C:\"
        ' or "C:\data"; a shorter string makes Substring throw, and nothing here catches it.
        Do While I < DriveList.Length
            If DriveList(I).Name = aDrive.Substring(0, 3) Then
                DriveFound = True
                Exit Do
            End If

            I = I + 1
        Loop
        If DriveFound = True Then
            ' The divisions are floating point, so Math.Round gives whole megabytes, e.g.
            ' 5,368,709,120 free bytes gives "5120 MB"; a drive that is not ready makes
            ' TotalFreeSpace throw to the caller.
            DriveFreeSpace = Math.Round(CDbl(DriveList(I).TotalFreeSpace / 1024 / 1024))
            FreeSpace = DriveFreeSpace.ToString() + " MB"
        Else
            FreeSpace = String.Empty

        End If
        Return FreeSpace
    End Function

    Private Function GetIpAddress() As String
        Try
            Dim ipAddr As String = ""

            Dim searcher As New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")

            Dim adapters As System.Management.ManagementObjectCollection = searcher.GetInstances()

            For Each mbj As System.Management.ManagementObject In adapters
                ' Takes the first address of the first IP-enabled adapter and stops, so later
                ' adapters and addresses are ignored.
                If CBool(mbj("IPEnabled")) Then
                    ipAddr = CType(mbj("IPAddress"), String())(0)
                    Exit For
                End If
            Next
            Return ipAddr
        Catch
            Return "None"
        End Try

    End Function

    ''' <summary>
    ''' 返回本机IP地址
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetIPAddressMethod() As String
        Dim IPAddr As String
        Dim arrIpAddr() As String

        arrIpAddr = GetAllIPAddress()
        If arrIpAddr.Length <= 0 Then
            IPAddr = "255.255.255.255"
        Else
            IPAddr = arrIpAddr(0)
        End If
        Return IPAddr
    End Function

    ''' <summary>
    ''' Mac
    ''' </summary>
    ''' <returns></returns>
    Private Function GetMacAddress() As String
        Try
            Dim macAddr As String = ""
            Dim mc As New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
            Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()
            For Each mo As System.Management.ManagementObject In moc
                ' Uses the same first-IP-enabled-adapter rule as GetIpAddress, but through its own
                ' query.
                If CBool(mo("IPEnabled")) Then
                    macAddr = mo("MacAddress").ToString()
                    Exit For
                End If
            Next
            Return macAddr

        Catch
            Return "None"

        End Try
    End Function

    ''' <summary>
    ''' 操作系统的版本号
    ''' </summary>
    ''' <returns></returns>
    Private Function GetSystemType() As String
        Try
            Dim os As String = ""
            Dim searcher As New System.Management.ManagementClass("Win32_OperatingSystem")

            Dim informations As System.Management.ManagementObjectCollection = searcher.GetInstances()
            Dim minfo As System.Management.ManagementObject
            For Each minfo In informations
                ' Keeps the Version of the last Win32_OperatingSystem instance enumerated, or an
                ' empty string if none are returned.
                os = minfo("Version").ToString()
            Next
            Return os
        Catch
            Return "None"
        End Try
    End Function

    ''' <summary>
    ''' 获取硬盘总空间
    ''' </summary>
    ''' <param name="aDrive"></param>
    ''' <returns></returns>
    Public Shared Function GetTotalDiscSpace(aDrive As String) As String
        Dim TotalSpace As String

        Dim DriveList() As DriveInfo = DriveInfo.GetDrives()
        Dim I As Integer = 0
        Dim DriveFound As Boolean
        Dim DriveTotalSpace As Long

        Do While I < DriveList.Length
            ' Same prefix match as GetFreeDiscSpace, with the same three-character minimum on
            ' aDrive.
            If DriveList(I).Name = aDrive.Substring(0, 3) Then
                DriveFound = True
                Exit Do
            End If
            I = I + 1
        Loop
        If DriveFound = True Then
            ' Reports TotalSize in place of free space, rounded the same way, e.g. 256,060,514,304
            ' bytes gives "244198 MB".
            DriveTotalSpace = Math.Round(CDbl(DriveList(I).TotalSize / 1024 / 1024))
            TotalSpace = DriveTotalSpace.ToString() + " MB"
        Else
            TotalSpace = String.Empty
        End If
        Return TotalSpace
    End Function


    ''' <summary>
    ''' 获取物理内存总量
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetTotalMemorySize() As String
        Dim MemSize As String
        Try
            Dim managerClass As New System.Management.ManagementClass("Win32_ComputerSystem")
            Dim searcher As System.Management.ManagementObjectCollection = managerClass.GetInstances()
            For Each m As System.Management.ManagementObject In searcher
                ' The TotalPhysicalMemory bytes of the first instance are returned as whole megabytes
                ' with "MB" appended and no space, unlike the " MB" used by the disk helpers.
                MemSize = (CULng(m("TotalPhysicalMemory")) \ 1024 \ 1024).ToString + "MB"
                Return MemSize
            Next
            ' With no Win32_ComputerSystem instance, or on any error, the "CPU Name" placeholder
            ' is returned rather than a size.
            Return "CPU Name"
        Catch
            Return "CPU Name"
        End Try
    End Function

    ''' <summary>
    ''' 获取物理内存大小，单位M
    ''' </summary>
    ''' <returns></returns>
    Private Function GetTotalPhysicalMemory() As String
        Try
            Dim physical As String = ""
            Dim searcher As New System.Management.ManagementClass("Win32_ComputerSystem")

            Dim informations As System.Management.ManagementObjectCollection = searcher.GetInstances()
            Dim minfo As System.Management.ManagementObject
            For Each minfo In informations
                ' Integer division truncates rather than rounds, e.g. 17,179,262,976 bytes gives
                ' 16383, not 16384.
                physical = (CULng(minfo("TotalPhysicalMemory")) \ 1024 \ 1024).ToString()
            Next
            Return physical
        Catch
            Return "None"
        End Try

    End Function

    ''' <summary>
    ''' 操作系统的登录用户名
    ''' </summary>
    ''' <returns></returns>
    Private Function GetLoginUserName() As String
        Try
            Dim nameInfo As String = ""

            Dim searcher As New System.Management.ManagementClass("Win32_ComputerSystem")

            Dim informations As System.Management.ManagementObjectCollection = searcher.GetInstances()
            Dim minfo As System.Management.ManagementObject
            For Each minfo In informations
                ' UserName can be null when no user is logged on interactively; ToString then
                ' throws and the method returns "None".
                nameInfo = minfo("UserName").ToString()
            Next

            Return nameInfo
        Catch
            Return "None"
        End Try
    End Function

#End Region
    Private Shared m_Instance As ComputerInfo
    ''' <summary>
    ''' The first call runs every probe through the constructor; later calls return the cached
    ''' object, so its fields never refresh during the process.
    ''' </summary>
    Public Shared Function Instance() As ComputerInfo
        If m_Instance Is Nothing Then
            m_Instance = New ComputerInfo
        End If
        Instance = m_Instance
    End Function
End Class
