Imports AppCore
Imports AppCore.FormsBase
Imports AppCore.SkinBase

''' <summary>
''' xUnit builds a new instance for each test and disposes it afterwards, so FormTest's Dispose
''' closes whatever forms each test left open.
''' </summary>
Public Class FormSkinBaseTests
    Inherits FormTest

    <Fact>
    Public Sub AFormThatRefusesUserCloseClosesOnlyThroughDoClose()
        Dim f As New FormSkinBase With {.DisableUserClose = True}
        ShowAndPump(f, New Rectangle(100, 100, 200, 100))
        ' Close is the user's path and is refused while DisableUserClose is set, so the form stays
        ' visible and undisposed.
        f.Close()
        Assert.False(f.IsDisposed)
        Assert.True(f.Visible)
        ' DoClose closes even while DisableUserClose is set, and a form shown with Show is
        ' disposed once it closes.
        f.DoClose()
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub TurningUserCloseBackOnLetsCloseThroughAndEachChangeIsAnnouncedOnce()
        Dim f As New FormSkinBase()
        Dim changes As Integer = 0
        AddHandler f.EnableSafeCloseChanged, Sub(sender As Object, e As EventArgs) changes += 1
        f.DisableUserClose = True
        f.DisableUserClose = True
        f.DisableUserClose = False
        ' Setting True, True, then False gives 2 and not 3: the second True changes nothing, so no
        ' event is raised for it.
        Assert.Equal(2, changes)
        ShowAndPump(f, New Rectangle(100, 100, 200, 100))
        ' With DisableUserClose back to False, the ordinary Close goes through and disposes the
        ' form.
        f.Close()
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub AnArabicApplicationLaysItsFormsOutRightToLeft()
        Using english As New FormSkinBase()
            Assert.Equal(RightToLeft.No, english.RightToLeft)
        End Using
        ' AppSetInfo.isArabic is shared and is read when a form is built, so it is reset in
        ' Finally to keep the forms of later tests left to right.
        AppSetInfo.isArabic = True
        Try
            Using arabic As New FormSkinBase()
                Assert.Equal(RightToLeft.Yes, arabic.RightToLeft)
                Assert.True(arabic.RightToLeftLayout)
            End Using
        Finally
            AppSetInfo.isArabic = False
        End Try
    End Sub

End Class

Public Class FormSkinControlMovableTests
    Inherits FormTest

    <Fact>
    Public Sub DraggingARegisteredControlMovesTheFormByTheMouseOffset()
        Dim f As New DragForm()
        ShowAndPump(f, New Rectangle(100, 100, 200, 100))
        f.Bar.Press(5, 5)
        f.Bar.MoveTo(15, 10)
        ' The press at (5, 5) and the move to (15, 10) give an offset of (10, 5), so the form goes
        ' from (100, 100) to (110, 105).
        Assert.Equal(New Point(110, 105), f.Location)
        f.Bar.Release(15, 10)
        f.Bar.MoveTo(60, 60)
        ' Once the button is released, moves no longer drag, so the form stays where the last drag
        ' left it.
        Assert.Equal(New Point(110, 105), f.Location)
    End Sub

    <Fact>
    Public Sub OnlyThePressedRegisteredControlDragsTheForm()
        Dim f As New DragForm()
        ShowAndPump(f, New Rectangle(100, 100, 200, 100))
        f.Bar.MoveTo(30, 30)
        ' A move with no press before it does not drag.
        Assert.Equal(New Point(100, 100), f.Location)
        f.Bar.Press(5, 5)
        f.Other.Press(5, 5)
        f.Bar.MoveTo(30, 30)
        ' Other was pressed after Bar, so moves reported by Bar are ignored even though Bar was
        ' never released.
        Assert.Equal(New Point(100, 100), f.Location)
        f.Other.Release(5, 5)
        f.Unregister(f.Bar)
        f.Bar.Press(5, 5)
        f.Bar.MoveTo(30, 30)
        ' After UnRegisterMovableControl, a press and a move on Bar no longer drag the form.
        Assert.Equal(New Point(100, 100), f.Location)
    End Sub

End Class

Public Class FormSkinLayeredTests
    Inherits FormTest

    <Fact>
    Public Sub ALayeredFormHandsItsBitmapToUpdateLayeredWindow()
        Using f As New LayeredForm(), bmp As New Bitmap(20, 10)
            ' &H80020 is WS_EX_LAYERED (&H80000) plus WS_EX_TRANSPARENT (&H20). Both bits must be
            ' in the style that the form asks for when its window is created.
            Assert.Equal(&H80020, f.ExStyle And &H80020)
            ' A call with no bitmap sits outside Record.Exception, so it must return without
            ' throwing on any platform.
            f.UpdateLayeredWindow(Nothing)
            ' UpdateLayeredWindow is user32's: here only Windows runs it.
            Dim ex As Exception = Record.Exception(Sub() f.UpdateLayeredWindow(bmp))
            Assert.True(ex Is Nothing OrElse IsWindowsCallMissing(ex), If(ex Is Nothing, "", ex.ToString()))
        End Using
    End Sub

End Class

Public Class FormSkinShadowTests
    Inherits FormTest

    <Fact>
    Public Sub TheShadowSurroundsTheFormAndFollowsItsMovesAndSize()
        Dim f As New RoundShadowForm()
        f.SetRoundStyle(RoundStyle.All)
        ShowAndPump(f, New Rectangle(100, 100, 300, 200))
        ' The shadow is a separate open Form, so the test finds it through Application.OpenForms.
        Dim effect As FormSkinShadowEffect = OpenFormOf(Of FormSkinShadowEffect)()
        Assert.NotNull(f.Region)
        ' The shadow reaches 10 pixels beyond each side: a 300 x 200 form at (100, 100) gives 320
        ' x 220 at (90, 90).
        Assert.Equal(New Rectangle(90, 90, 320, 220), effect.Bounds)
        f.Location = New Point(150, 120)
        ' The move to (150, 120) puts the shadow at (140, 110), which keeps the same 10-pixel
        ' offset.
        Assert.Equal(New Point(140, 110), effect.Location)
        f.Size = New Size(400, 250)
        ' The resize to 400 x 250 makes the shadow 420 x 270.
        Assert.Equal(New Size(420, 270), effect.Size)
        f.Close()
        ' Closing the form also disposes its shadow.
        Assert.True(effect.IsDisposed)
    End Sub

    <Fact>
    Public Sub AFormThatRefusesUserCloseStillClosesItsShadow()
        Dim f As New RoundShadowForm With {.DisableUserClose = True}
        ShowAndPump(f, New Rectangle(100, 100, 300, 200))
        Dim effect As FormSkinShadowEffect = OpenFormOf(Of FormSkinShadowEffect)()
        ' The shadow takes on the form's DisableUserClose, so only the owner's DoClose takes it
        ' down.
        Assert.True(effect.DisableUserClose)
        f.DoClose()
        Assert.True(effect.IsDisposed)
        f.DisableUserClose = False
    End Sub

End Class

Public Class FormShadowedTests
    Inherits FormTest

    <Fact>
    Public Sub ARoundedFormGetsTheFlatShadowAroundIt()
        Dim f As New ShadowedForm(8, RoundStyle.All)
        ShowAndPump(f, New Rectangle(100, 100, 300, 200))
        ' With an 8-pixel radius on all corners, the corner pixel (1, 1) lies outside the region
        ' and (150, 1) on the top edge lies inside.
        Assert.False(f.Region.IsVisible(1, 1))
        Assert.True(f.Region.IsVisible(150, 1))
        Dim effect As FormShadowEffect = OpenFormOf(Of FormShadowEffect)()
        Assert.Equal(FormShadowStyle.Flat, effect.ShadowStyle)
        ' IsSelfShadowForm recognises the handle of a live shadow window.
        Assert.True(FormShadowEffect.IsSelfShadowForm(effect.Handle))
        ' This shadow reaches 8 pixels beyond each side: 300 x 200 at (100, 100) becomes 316 x 216
        ' at (92, 92).
        Assert.Equal(New Rectangle(92, 92, 316, 216), effect.Bounds)
        f.Location = New Point(200, 150)
        Assert.Equal(New Point(192, 142), effect.Location)
        f.SetRoundStyle(RoundStyle.None)
        ' Turning rounding off switches the shadow from Flat to Glossy and gives the corner pixel
        ' back to the region.
        Assert.Equal(FormShadowStyle.Glossy, effect.ShadowStyle)
        Assert.True(f.Region.IsVisible(1, 1))
    End Sub

    <Fact>
    Public Sub AFormThatRefusesUserCloseStillClosesItsShadow()
        Dim f As New ShadowedForm(8, RoundStyle.All) With {.DisableUserClose = True}
        ShowAndPump(f, New Rectangle(100, 100, 300, 200))
        Dim effect As FormShadowEffect = OpenFormOf(Of FormShadowEffect)()
        ' The handle is read before DoClose because reading Handle on a disposed control throws
        ' ObjectDisposedException.
        Dim handle As IntPtr = effect.Handle
        f.DoClose()
        Assert.True(effect.IsDisposed)
        ' After the close, the old handle is no longer taken as a shadow window.
        Assert.False(FormShadowEffect.IsSelfShadowForm(handle))
        f.DisableUserClose = False
    End Sub

End Class

Public Class FormSkinNoActiveShadowTests
    Inherits FormTest

    ''' <summary>
    ''' The popup is 200 x 100 and the point is (500, 400). TopLeft puts the popup's corner on the
    ''' point. TopCenter gives x = 500 - 100 = 400. BottomCenter also gives y = 400 - 100 = 300.
    ''' BottomRight gives (500 - 200, 400 - 100).
    ''' </summary>
    <Theory>
    <InlineData(FormSkinNoActiveShadow.LocationReference.TopLeft, 500, 400)>
    <InlineData(FormSkinNoActiveShadow.LocationReference.TopCenter, 400, 400)>
    <InlineData(FormSkinNoActiveShadow.LocationReference.BottomCenter, 400, 300)>
    <InlineData(FormSkinNoActiveShadow.LocationReference.BottomRight, 300, 300)>
    Public Sub ShowAtPlacesThePopupByItsReferencePoint(ByVal refer As FormSkinNoActiveShadow.LocationReference, ByVal x As Integer, ByVal y As Integer)
        Using owner As New Form(), popup As New Popup()
            ' ShowAt places the popup, then shows it through user32 (Windows only here), after
            ' which it would add the shadow.
            Assert.True(IsWindowsCallMissing(Record.Exception(Sub() popup.ShowAt(refer, New Point(500, 400), owner))))
            ' The location and the owner are both set before the user32 call, so they can be
            ' checked after it fails.
            Assert.Equal(New Point(x, y), popup.Location)
            Assert.Same(owner, popup.Owner)
        End Using
    End Sub

    <Fact>
    Public Sub APopupWithoutAnOwnerIsNotShown()
        Using popup As New Popup()
            ' Both Show and setting Visible to True need an owner. Hiding does not, so the line
            ' after this one does not throw.
            Assert.Throws(Of InvalidOperationException)(Sub() popup.Show())
            Assert.Throws(Of InvalidOperationException)(Sub() popup.Visible = True)
            popup.Visible = False
        End Using
    End Sub

    <Fact>
    Public Sub TheShadowWrapsItsPopupWithTheMarginItAsksFor()
        Using popup As New Popup With {.Bounds = New Rectangle(50, 60, 300, 200)}, shadow As New FormSkinNoActiveShadowEffect(popup)
            ' The shadow reaches 5 pixels beyond each side: 300 x 200 at (50, 60) becomes 310 x
            ' 210 at (45, 55).
            Assert.Equal(New Rectangle(45, 55, 310, 210), shadow.Bounds)
            shadow.RequireMargin(3, 12, 3, 3)
            ' Only the top margin of 12 goes beyond the 5 the shadow already has. The remaining 7
            ' go to the top of ExtraMargin, and the shadow grows to 217 pixels high.
            Assert.Equal(New Padding(0, 7, 0, 0), shadow.ExtraMargin)
            Assert.Equal(New Size(310, 217), shadow.Size)
            popup.Location = New Point(70, 80)
            ' The popup moves to (70, 80): x is 70 - 5 = 65 and y is 80 - 5 - 7 = 68.
            Assert.Equal(New Point(65, 68), shadow.Location)
            ' A left margin beyond the shadow moves the window left by as much as it widens it.
            shadow.RequireMargin(12, 12, 3, 3)
            ' A left margin of 12 needs 7 more pixels: x becomes 70 - 5 - 7 = 58 and the width 310
            ' + 7 = 317.
            Assert.Equal(New Rectangle(58, 68, 317, 217), shadow.Bounds)
        End Using
    End Sub

End Class

Public Class PopupWindowHelperMessageFilterTests
    Inherits FormTest

    Private Const WM_MOUSEMOVE As Integer = &H200
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_NCRBUTTONDOWN As Integer = &HA4

    <Fact>
    Public Sub APressOutsideThePopupClosesItAndOneInsideDoesNot()
        Dim popup As New Form(), other As New Form(), button As New Button()
        popup.Controls.Add(button)
        ShowAndPump(popup, New Rectangle(100, 100, 200, 100))
        ShowAndPump(other, New Rectangle(400, 100, 200, 100))
        Dim filter As New PopupWindowHelperMessageFilter(popup)
        ' These messages leave the popup open: a press on the popup, a press on its child button,
        ' and a move over another form.
        For Each m As Message In {Message.Create(popup.Handle, WM_LBUTTONDOWN, IntPtr.Zero, IntPtr.Zero),
                                  Message.Create(button.Handle, WM_LBUTTONDOWN, IntPtr.Zero, IntPtr.Zero),
                                  Message.Create(other.Handle, WM_MOUSEMOVE, IntPtr.Zero, IntPtr.Zero)}
            ' PreFilterMessage returns False, so the messages are passed on and never swallowed.
            Assert.False(filter.PreFilterMessage(m))
        Next
        Assert.False(popup.IsDisposed)
        ' A non-client right press over another form closes and disposes the popup, and the
        ' message still passes on.
        Assert.False(filter.PreFilterMessage(Message.Create(other.Handle, WM_NCRBUTTONDOWN, IntPtr.Zero, IntPtr.Zero)))
        Assert.True(popup.IsDisposed)
    End Sub

End Class

Public Class PFontsTests

    <Fact>
    Public Sub FontsAreSizedByTheirName()
        Assert.Equal(9.0F, PFonts.Font12.SizeInPoints)
        Assert.Equal(FontStyle.Bold, PFonts.Font12Bold.Style)
        Assert.Equal(GraphicsUnit.Pixel, PFonts.Font10Fixed.Unit)
        ' Font10Fixed is measured in pixels, so its Size is the number in its name.
        Assert.Equal(10.0F, PFonts.Font10Fixed.Size)
        Assert.Equal(PFonts.DefaultFontFamily, PFonts.Font72.FontFamily)
    End Sub

End Class
