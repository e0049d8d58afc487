''' <summary>
''' Lets a form block closing by the user: DisableUserClose clears the bSafeCloseEnabled flag,
''' OnFormClosing cancels user closes while it is false, and DoClose sets it before closing.
''' </summary>
Public Class FormSkinBase

    Public Event EnableSafeCloseChanged As EventHandler

    Public Property isRegion As Boolean

    Private bDisableUserClose As Boolean

    Public Property DisableUserClose As Boolean
        Get
            Return Me.bDisableUserClose
        End Get
        Set(ByVal value As Boolean)
            ' The event fires only on a real change.
            If value <> Me.bDisableUserClose Then
                Me.bDisableUserClose = value
                ' Enabling user close again sets the flag, so user closes pass.
                bSafeCloseEnabled = Not value
                RaiseEvent EnableSafeCloseChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property


    Protected ReadOnly Property InDesigner As Boolean
        Get
            Return False
        End Get
    End Property

 
    Public Sub New()
        bSafeCloseEnabled = True
        isRegion = False

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If AppSetInfo.isArabic Then
            RightToLeft = System.Windows.Forms.RightToLeft.Yes
            RightToLeftLayout = True
        End If
    End Sub

    Public Sub DoClose()
        ' Setting the flag first lets this close pass OnFormClosing; it stays set afterwards.
        bSafeCloseEnabled = True
        Me.Close()
    End Sub

    Dim bSafeCloseEnabled As Boolean
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        ' Closes for any other reason are never cancelled here.
        If Me.DisableUserClose AndAlso e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = Not bSafeCloseEnabled
        End If
    End Sub
End Class
