Imports System.Threading

Public Class ThreadHelper

    ''' <summary>
    ''' 当前线程是否为主线程（进程的第一个托管线程）
    ''' </summary>
    Public Shared Function CurrentThreadIsMainThread() As Boolean
        ' Only the thread whose ManagedThreadId is 1 gives True; every other thread gives False.
        Return Thread.CurrentThread.ManagedThreadId = 1
    End Function

End Class
