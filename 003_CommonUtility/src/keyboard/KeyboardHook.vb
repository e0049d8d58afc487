Namespace keyboard

#Region "Hotkey Handler"
    ''' <summary>
    '''  快捷键处理
    ''' </summary>
    Public Delegate Sub HotKeyHandler()
#End Region

End Namespace
