Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading


Public Module SingleInstance

    ''' <summary>
    ''' Held here so the named mutex stays open until ReleaseMutex.
    ''' </summary>
    Private _mutex As Mutex

    Private Sub CreateMutexFromGuid(ByRef createdNew As Boolean)
        ' The program's own GUID, so each program that uses this library has its own mutex. Throws
        ' when the program has no GuidAttribute, which makes CreateMutex use its assembly name instead.
        Dim mutexName As String = CType(Attribute.GetCustomAttribute(Assembly.GetEntryAssembly, GetType(GuidAttribute)), GuidAttribute).Value
        ' createdNew is False when another process already has a mutex with this name.
        _mutex = New Mutex(True, mutexName, createdNew)
    End Sub

    ''' <summary>
    ''' Create a mutex. If the mutex already exists, return false
    ''' </summary>
    Public Function CreateMutex() As Boolean
        Dim createdNew As Boolean
        Try
            CreateMutexFromGuid(createdNew)
        Catch
            Try
                CreateMutexFromAssemblyName(createdNew)
            Catch
            End Try
        End Try
        ' Stays False if both attempts threw, so a failure looks like another copy running.
        Return createdNew
    End Function

    Private Sub CreateMutexFromAssemblyName(ByRef createdNew As Boolean)
        _mutex = New Mutex(True, Assembly.GetEntryAssembly.FullName, createdNew)
    End Sub

    ''' <summary>
    ''' Release Mutex
    ''' </summary>
    Public Sub ReleaseMutex()
        Try
            If _mutex IsNot Nothing Then
                _mutex.Close()
            End If
        Catch
        End Try
    End Sub

End Module
