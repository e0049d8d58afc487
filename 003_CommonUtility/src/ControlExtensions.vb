Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports log4net

Public Module ControlExtensions
    Private ReadOnly log As ILog = LogManager.GetLogger(GetType(ControlExtensions))

    ''' <summary>
    ''' 对控件执行 <paramref name="callback"/>.Invoke 操作。
    ''' </summary>
    ''' <param name="ctrl">UI控件</param>
    ''' <param name="callback">控件的事件回调函数。</param>
    ''' <remarks>在不知道ctrl运行在哪个线程的时候执行。</remarks>
    <Extension()>
    Public Sub SafeBeginInvokeCallback(ByVal ctrl As Control, ByVal callback As MethodInvoker)
        Try
            If Not ctrl.InvokeRequired Then
                callback.Invoke()
            Else
                ' BeginInvoke only queues the callback and returns at once; exceptions it
                ' throws later on the UI thread are not caught by this Try. On the UI thread
                ' the callback runs immediately instead.
                ctrl.BeginInvoke(callback)
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' 安全控件调用。
    ''' </summary>
    ''' <typeparam name="TObject">UI控件。</typeparam>
    ''' <param name="object">UI控件。</param>
    ''' <param name="action">控件的事件回调函数。</param>
    ''' <remarks>在主线程上执行。</remarks>
    <Extension()>
    Public Sub SafeInvoke(Of TObject As Control)(ByVal [object] As TObject, ByVal action As Action)
        ' A missing control or callback is a silent no-op.
        If [object] Is Nothing OrElse action Is Nothing Then Return

        Try
            ' The Action becomes a Func returning Nothing so the thread check lives only in
            ' the Func overload; the result is dropped.
            SafeInvoke(Of TObject, Object)([object], New Func(Of Object)(Function()
                                                                           action()
                                                                           Return Nothing
                                                                       End Function))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Sync invoke
    ''' </summary>
    ''' <typeparam name="TObject">The type of the UI control</typeparam>
    ''' <param name="object">The UI function.</param>
    ''' <param name="action">The event callback of the function.</param>
    ''' <remarks>At main thread.</remarks>
    <Extension()>
    Public Sub SafeInvoke(Of TObject As Control)(ByVal [object] As TObject, ByVal action As Action(Of TObject))
        If [object] Is Nothing OrElse action Is Nothing Then Return

        Try
            ' The lambda captures the control so the callback receives it as its argument.
            SafeInvoke(Of TObject)([object], New Action(Sub() action([object])))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Sync invoke
    ''' </summary>
    ''' <typeparam name="TObject">The type of the UI control</typeparam>
    ''' <param name="object">The UI function.</param>
    ''' <param name="function">The event callback of the function.</param>
    ''' <remarks>At main thread.</remarks>
    <Extension()>
    Public Function SafeInvoke(Of TObject As Control, TResult)(ByVal [object] As TObject, ByVal [function] As Func(Of TResult)) As TResult
        ' Null input returns the default of TResult without running anything.
        If [object] Is Nothing OrElse [function] Is Nothing Then Return Nothing

        Try
            ' Invoke blocks until the UI thread has run the function and returns its result as
            ' Object, hence the DirectCast. Any exception yields Nothing, the default of
            ' TResult, so a failure looks like a real default result.
            Return If([object].InvokeRequired, DirectCast([object].Invoke([function]), TResult), [function]())
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sync invoke
    ''' </summary>
    ''' <typeparam name="TObject">The type of the UI control</typeparam>
    ''' <typeparam name="TResult">The type of the Result.</typeparam>
    ''' <param name="object">The UI function.</param>
    ''' <param name="function">The event callback of the function.</param>
    ''' <returns>The value of TResult.</returns>
    ''' <remarks>returns the TResult.</remarks>
    <Extension()>
    Public Function SafeInvoke(Of TObject As Control, TResult)(ByVal [object] As TObject, ByVal [function] As Func(Of TObject, TResult)) As TResult
        If [object] Is Nothing OrElse [function] Is Nothing Then Return Nothing

        Try
            Return SafeInvoke(Of TObject, TResult)([object], New Func(Of TResult)(Function() [function]([object])))
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 安全控件调用。
    ''' </summary>
    ''' <param name="ctrl">UI控件。</param>
    ''' <param name="callback">控件的事件回调函数。</param>
    ''' <remarks>在主线程上执行。</remarks>
    <Extension>
    Public Sub SafeInvokeCallback(ByVal ctrl As Control, ByVal callback As MethodInvoker)
        Try
            If Not ctrl.InvokeRequired Then
                callback.Invoke()
            Else
                ' Invoke waits for the UI thread to run the callback, so calling this while
                ' the UI thread waits on the current thread blocks both.
                ctrl.Invoke(callback)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Module
