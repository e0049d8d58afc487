''' <summary>
''' Holds the state of one update run as process-wide values. Every property is Shared and simply
''' reads or writes its own private Shared field, with no checks, conversion or change notice.
''' Because nothing is per instance, setting a value through the class name or through any instance
''' changes it for every reader in the process. Until set, string properties return Nothing, the
''' Boolean ones False and the size 0. Version, time and checksum are kept as raw text, and nothing
''' here parses or validates them.
''' </summary>
Public Class UpdateInfo

    ''' <summary>
    ''' Update file on disk
    ''' </summary>

    Public Shared Property DownloadedFile As String
        Get
            Return m_DownloadedFile
        End Get
        Set(ByVal value As String)
            m_DownloadedFile = value
        End Set
    End Property
    Private Shared m_DownloadedFile As String
    ''' <summary>
    ''' Update file known to be a package on disk
    ''' </summary>

    Public Shared Property DownloadedTempFile As String
        Get
            Return m_DownloadedTempFile
        End Get
        Set(ByVal value As String)
            m_DownloadedTempFile = value
        End Set
    End Property
    Private Shared m_DownloadedTempFile As String

    Public Shared Property DownloadURL As String
        Get
            Return m_DownloadURL
        End Get
        Set(ByVal value As String)
            m_DownloadURL = value
        End Set
    End Property
    Private Shared m_DownloadURL As String

    Public Shared Property ExecutablePath As String
        Get
            Return m_ExecutablePath
        End Get
        Set(ByVal value As String)
            m_ExecutablePath = value
        End Set
    End Property
    Private Shared m_ExecutablePath As String
    Public Shared Property ProductIdentify As String
        Get
            Return m_ProductIdentify
        End Get
        Set(ByVal value As String)
            m_ProductIdentify = value
        End Set
    End Property
    Private Shared m_ProductIdentify As String
    ''' <summary>
    ''' Update Zip Size
    ''' </summary>

    Public Shared Property DownloadedFileSize As Long
        Get
            Return m_DownloadedFileSize
        End Get
        Set(ByVal value As Long)
            m_DownloadedFileSize = value
        End Set
    End Property
    Private Shared m_DownloadedFileSize As Long
    ''' <summary>
    ''' Update type is full
    ''' </summary>

    Public Shared Property FullUpdate As Boolean
        Get
            Return m_FullUpdate
        End Get
        Set(ByVal value As Boolean)
            m_FullUpdate = value
        End Set
    End Property
    Private Shared m_FullUpdate As Boolean
    ''' <summary>
    ''' Update file Full path
    ''' </summary>

    Public Shared Property Zip7Path As String
        Get
            Return m_Zip7Path
        End Get
        Set(ByVal value As String)
            m_Zip7Path = value
        End Set
    End Property
    Private Shared m_Zip7Path As String
    ''' <summary>
    ''' Update zip file MD5
    ''' </summary>

    Public Shared Property MD5 As String
        Get
            Return m_MD5
        End Get
        Set(ByVal value As String)
            m_MD5 = value
        End Set
    End Property
    Private Shared m_MD5 As String

    Public Shared Property OpenUrl As String
        Get
            Return m_OpenUrl
        End Get
        Set(ByVal value As String)
            m_OpenUrl = value
        End Set
    End Property
    Private Shared m_OpenUrl As String
    Public Shared Property ProductName As String
        Get
            Return m_ProductName
        End Get
        Set(ByVal value As String)
            m_ProductName = value
        End Set
    End Property
    Private Shared m_ProductName As String

    Public Shared Property Changelog As String
        Get
            Return m_Changelog
        End Get
        Set(ByVal value As String)
            m_Changelog = value
        End Set
    End Property
    Private Shared m_Changelog As String

    ''' <summary>
    ''' Version and DownloadVersion are separate plain strings; nothing here compares them or checks
    ''' that they parse as version numbers.
    ''' </summary>
    Public Shared Property Version() As String
        Get
            Return m_Version
        End Get
        Set(ByVal value As String)
            m_Version = value
        End Set
    End Property
    Private Shared m_Version As String
    Public Shared Property DownloadVersion As String
        Get
            Return m_DownloadVersion
        End Get
        Set(ByVal value As String)
            m_DownloadVersion = value
        End Set
    End Property
    Private Shared m_DownloadVersion As String

    ''' <summary>
    ''' Instances carry no data of their own, since every member is Shared; constructing one neither
    ''' resets nor copies any value.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stored as a String rather than a DateTime, so whatever text is assigned comes back
    ''' unchanged; its backing field is m_LastUpdate.
    ''' </summary>
    Public Shared Property LastUpdateTime() As String
        Get
            Return m_LastUpdate
        End Get
        Set(ByVal value As String)
            m_LastUpdate = value
        End Set
    End Property
    Private Shared m_LastUpdate As String

    ''' <summary>
    ''' Like the other Boolean flags, starts as False and keeps its last assigned value for the life
    ''' of the process.
    ''' </summary>
    Public Shared Property IsSelectUpdate() As Boolean
        Get
            Return m_IsSelectUpdate
        End Get
        Set(ByVal value As Boolean)
            m_IsSelectUpdate = value
        End Set
    End Property
    Private Shared m_IsSelectUpdate As Boolean

    Public Shared Property UInstall() As Boolean
        Get
            Return m_UInstall
        End Get
        Set(ByVal value As Boolean)
            m_UInstall = value
        End Set
    End Property
    Private Shared m_UInstall As Boolean

    Public Shared Property InstallType() As String
        Get
            Return m_InstallType
        End Get
        Set(ByVal value As String)
            m_InstallType = value
        End Set
    End Property
    Private Shared m_InstallType As String

    ''' <summary>
    ''' Returns exactly the string last assigned, or Nothing if it was never set.
    ''' </summary>
    Public Shared Property LicenseBlock As String
        Get
            Return m_LicenseBlock
        End Get
        Set(ByVal value As String)
            m_LicenseBlock = value
        End Set
    End Property
    Private Shared m_LicenseBlock As String


    Public Shared Property Language As String
        Get
            Return m_Language
        End Get
        Set(ByVal value As String)
            m_Language = value
        End Set
    End Property
    Private Shared m_Language As String

End Class
