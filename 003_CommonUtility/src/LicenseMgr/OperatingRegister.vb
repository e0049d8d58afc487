' Reads machine hardware identifiers through WMI queries from System.Management. The shared
' functions are independent and keep no state between calls. Each one reads the first object its
' query returns and catches any exception, returning a fallback string instead, so callers never
' see an exception and never get Nothing.
Namespace LicenseMgr

    Public Class OperatingRegister

        Private Shared ReadOnly RegPath As String

        ''' <summary>
        ''' 获取硬盘序列号
        ''' </summary>
        Public Shared Function GetHardDiskID() As String
            Try
                Dim searcher As New Management.ManagementObjectSearcher("SELECT * FROM Win32_PhysicalMedia")
                Dim hDID As String = Nothing
                For Each mo As Management.ManagementObject In searcher.Get()
                    ' A SerialNumber that is Nothing makes ToString throw, and the catch then
                    ' returns NODISKID.
                    hDID = mo("SerialNumber").ToString().Trim()
                    Exit For
                Next
                ' A missing serial, or one shorter than 8 characters, becomes the marker NODISKID;
                ' for example, a 5-character serial yields NODISKID.
                Return If(String.IsNullOrEmpty(hDID) OrElse hDID.Length < 8, "NODISKID", hDID)
            Catch ex As Exception
                Return "NODISKID"
            End Try
        End Function

        ''' <summary>
        ''' 获取网卡MAC地址
        ''' </summary>
        Public Shared Function GetMACAddress() As String
            Try
                Dim searcher As New Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = TRUE")
                For Each mo As Management.ManagementObject In searcher.Get()
                    ' Only the first IP-enabled adapter is read.
                    Return mo("MACAddress").ToString().Trim()
                Next
                ' This is reached when no adapter has IP enabled.
                Return ""
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' 获取BIOS序列号
        ''' </summary>
        Public Shared Function GetBIOS() As String
            Try
                Dim searcher As New Management.ManagementObjectSearcher("SELECT * FROM Win32_BIOS")
                For Each mo As Management.ManagementObject In searcher.Get()
                    ' A Nothing serial throws here and is turned into an empty string by the
                    ' catch.
                    Return mo("SerialNumber").ToString().Trim()
                Next
                Return ""
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' 获取CPU序列号
        ''' </summary>
        Public Shared Function GetComputerCpuID() As String
            Dim cpuId As String = ""
            Try
                ' Binds directly to the processor whose DeviceID is CPU0 rather than enumerating
                ' processors. A missing object or property throws and yields an empty string.
                cpuId = New Management.ManagementObject("Win32_Processor.DeviceID='CPU0'").Properties("ProcessorID").Value.ToString().Trim()
                Return cpuId
            Catch
                Return ""
            End Try
        End Function

    End Class

End Namespace
