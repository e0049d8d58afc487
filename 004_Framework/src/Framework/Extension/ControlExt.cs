/*
 * Extension helpers for WinForms controls. They build data bindings from lambda expressions and
 * run delegates on a control's UI thread. They also map a screen point to a resize edge and pick
 * the matching cursor, push a bitmap into a layered window, shrink the font until the text fits,
 * and send Win32 messages to a control's handle. Most helpers are independent of each other.
 * FreezePainting is the exception: it keeps a per-control counter in a shared dictionary so that
 * nested freeze and unfreeze calls pair up.
 */
using System;
using System.Collections.Concurrent;
using System.ComponentModel;
using System.Drawing;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Framework.NativeMethod;
using Framework.Utility;

namespace Framework.Extension
{
    public static class ControlExt
    {
        /// <summary>
        /// Message id that SetWatermark passes to SendMessage, with showFocused as the first
        /// parameter and the text as the second.
        /// </summary>
        private const uint EmSetCueBanner = 0x1501;

        /// <summary>
        /// Nesting depth of FreezePainting per control. A control gets an entry on its first
        /// FreezePainting call, and the shown code only updates that entry afterwards.
        /// </summary>
        private static readonly ConcurrentDictionary<Control, int> FreezeCounters;

        static ControlExt()
        {
            FreezeCounters = new ConcurrentDictionary<Control, int>();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void AddRange<T>(this BindingList<T> list, System.Collections.Generic.IEnumerable<T> objects)
        {
            // Each item is added one at a time through list.Add, so the BindingList raises a
            // change notification for every item rather than one for the whole batch.
            objects.ForEach(list.Add);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Binding AddDataBinding<TTarget, TTargetProperty, TSource, TSourceProperty>(this TTarget control,
            Expression<Func<TTarget, TTargetProperty>> controlProperty,
            TSource @object,
            Expression<Func<TSource, TSourceProperty>> objectProperty)
            where TTarget : Control
        {
            // The property names come from the lambdas, so x => x.Text yields "Text". Any failure,
            // such as a bad expression or an unknown property, is caught and passed with its
            // exception to Log.E.
            try
            {
                return control.DataBindings.Add(
                    ExpressionExt.ExtractPropertyName(controlProperty), @object,
                    ExpressionExt.ExtractPropertyName(objectProperty));
            }
            catch (Exception ex)
            {
                Log.E(4074.TtS(), ex);
            }
            // On failure the caller gets a detached Binding with empty property names and a null
            // source, not null. The control's DataBindings is left unchanged.
            return new Binding(string.Empty, null, string.Empty);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Binding AddDataBinding<TTarget, TTargetProperty, TSource, TSourceProperty>(this TTarget control,
            Expression<Func<TTarget, TTargetProperty>> controlProperty,
            TSource @object,
            Expression<Func<TSource, TSourceProperty>> objectProperty,
            bool formattingEnabled,
            DataSourceUpdateMode updateMode)
            where TTarget : Control
        {
            // Same as the simpler overload, but the formatting flag and update mode are passed
            // through to DataBindings.Add.
            try
            {
                return control.DataBindings.Add(ExpressionExt.ExtractPropertyName(controlProperty), @object,
                    ExpressionExt.ExtractPropertyName(objectProperty), formattingEnabled, updateMode);
            }
            catch (Exception ex)
            {
                Log.E(4110.TtS(), ex);
            }
            return new Binding(string.Empty, null, string.Empty);
        }

        /// <summary>
        /// This overload also passes nullValue, formatString and formatInfo through to
        /// DataBindings.Add.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Binding AddDataBinding<TTarget, TTargetProperty, TSource, TSourceProperty>(this TTarget control,
            Expression<Func<TTarget, TTargetProperty>> controlProperty,
            TSource @object,
            Expression<Func<TSource, TSourceProperty>> objectProperty,
            bool formattingEnabled,
            DataSourceUpdateMode updateMode,
            object nullValue,
            string formatString,
            IFormatProvider formatInfo)
            where TTarget : Control
        {
            try
            {
                return control.DataBindings.Add(ExpressionExt.ExtractPropertyName(controlProperty), @object,
                    ExpressionExt.ExtractPropertyName(objectProperty), formattingEnabled, updateMode, nullValue,
                    formatString, formatInfo);
            }
            catch (Exception ex)
            {
                Log.E(4146.TtS(), ex);
            }
            return new Binding(string.Empty, null, string.Empty);
        }

        #region Invoke / BeginInvoke extension methods.

        /// <summary>
        /// These three overloads default needHandle to true, so they act only once the control's
        /// window handle exists.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeAllways(this Control control, Delegate method, params object[] args)
        {
            return InvokeAllways(control, true, method, args);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeIfRequired(this Control control, Delegate method, params object[] args)
        {
            return InvokeIfRequired(control, true, method, args);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void BeginInvokeIfRequired(this Control control, Delegate method, params object[] args)
        {
            BeginInvokeIfRequired(control, true, method, args);
        }

        /// <summary>
        /// Unlike InvokeIfRequired, this still runs the delegate on the calling thread when the
        /// control is null, has no handle, or is disposing or disposed. It skips the delegate only
        /// when method is null.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeAllways(this Control control, bool needHandle, Delegate method,
            params object[] args)
        {
            try
            {
                if (method == null)
                    return null;
                if (control != null)
                    if (!needHandle || control.IsHandleCreated)
                        if (!control.Disposing && !control.IsDisposed)
                            if (control.InvokeRequired)
                            {
                                // Marshals a call to this same method onto the UI thread. There
                                // InvokeRequired is false, so the second pass falls through to
                                // DynamicInvoke and its result comes back through Control.Invoke.
                                return control.Invoke(
                                    new Func<Control, bool, Delegate, object[], object>(InvokeAllways),
                                    new object[] { control, needHandle, method, args });
                            }
                // Reached when no marshaling is needed, and also when any of the control checks
                // above fail.
                return method.DynamicInvoke(args);
            }
            catch (ObjectDisposedException)
            {
            }
            // A disposal that races with the call is swallowed and gives null. Other exceptions
            // from the delegate propagate to the caller.
            return null;
        }

        /// <summary>
        /// Runs the delegate only when the method and control are non-null, the handle requirement
        /// is met and the control is not disposing or disposed. Otherwise it returns null without
        /// running anything.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object InvokeIfRequired(this Control control, bool needHandle, Delegate method,
            params object[] args)
        {
            try
            {
                if (method != null)
                    if (control != null)
                        if (!needHandle || control.IsHandleCreated)
                            if (!control.Disposing && !control.IsDisposed)
                            {
                                if (control.InvokeRequired)
                                {
                                    // Re-enters this method on the UI thread, where the checks run
                                    // again before the direct call.
                                    return control.Invoke(
                                        new Func<Control, bool, Delegate, object[], object>(InvokeIfRequired),
                                        new object[] { control, needHandle, method, args });
                                }
                                return method.DynamicInvoke(args);
                            }
            }
            catch (ObjectDisposedException)
            {
            }
            return null;
        }

        /// <summary>
        /// Always posts through BeginInvoke, even when already on the UI thread. It returns
        /// nothing, so the caller never sees the delegate's result.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void BeginInvokeIfRequired(this Control control, bool needHandle, Delegate method,
            params object[] args)
        {
            try
            {
                if (control != null)
                    if (!needHandle || control.IsHandleCreated)
                        if (!control.Disposing && !control.IsDisposed)
                        {
                            control.BeginInvoke(method, args);
                        }
            }
            catch (ObjectDisposedException)
            {
            }
        }

        #endregion

        [MethodImpl(MethodImplOptions.NoInlining)]
        [CLSCompliant(false)]
        public static void SetCursorFromHitTest(this Control control, NativeMethods.HitTests hitTest)
        {
            // Opposite edges share a double-arrow cursor, and diagonal corners share the matching
            // diagonal cursor.
            switch (hitTest)
            {
                case NativeMethods.HitTests.HTLEFT:
                case NativeMethods.HitTests.HTRIGHT:
                    control.Cursor = Cursors.SizeWE;
                    break;
                case NativeMethods.HitTests.HTTOP:
                case NativeMethods.HitTests.HTBOTTOM:
                    control.Cursor = Cursors.SizeNS;
                    break;
                case NativeMethods.HitTests.HTTOPLEFT:
                case NativeMethods.HitTests.HTBOTTOMRIGHT:
                    control.Cursor = Cursors.SizeNWSE;
                    break;
                case NativeMethods.HitTests.HTTOPRIGHT:
                case NativeMethods.HitTests.HTBOTTOMLEFT:
                    control.Cursor = Cursors.SizeNESW;
                    break;
                // Any other hit test, including HTCLIENT, restores the control's default cursor.
                default:
                    control.ResetCursor();
                    break;
            }
        }

        /// <summary>
        /// Converts the screen point to client coordinates and classifies it against a border of
        /// the given thickness on each side. The left and right columns are checked first so that
        /// corners win over plain edges.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        [CLSCompliant(false)]
        public static NativeMethods.HitTests ScreenPointToHitTest(this Control control, Point screenPoint,
            Padding edgeThickness)
        {
            var pointToClient = control.PointToClient(screenPoint);

            // Example: client size 200x100 with a padding of 5 on every side. The point (2,98) has
            // X<5 and Y>=95, so the result is HTBOTTOMLEFT. The point (100,50) passes every test
            // and gives HTCLIENT.
            if (pointToClient.X < edgeThickness.Left)
            {
                if (pointToClient.Y < edgeThickness.Top)
                    return NativeMethods.HitTests.HTTOPLEFT;
                if (pointToClient.Y >= control.ClientSize.Height - edgeThickness.Bottom)
                    return NativeMethods.HitTests.HTBOTTOMLEFT;
                return NativeMethods.HitTests.HTLEFT;
            }

            if (pointToClient.X >= control.ClientSize.Width - edgeThickness.Right)
            {
                if (pointToClient.Y < edgeThickness.Top)
                    return NativeMethods.HitTests.HTTOPRIGHT;
                if (pointToClient.Y >= control.ClientSize.Height - edgeThickness.Bottom)
                    return NativeMethods.HitTests.HTBOTTOMRIGHT;
                return NativeMethods.HitTests.HTRIGHT;
            }

            if (pointToClient.Y < edgeThickness.Top)
                return NativeMethods.HitTests.HTTOP;
            if (pointToClient.Y >= control.ClientSize.Height - edgeThickness.Bottom)
                return NativeMethods.HitTests.HTBOTTOM;
            return NativeMethods.HitTests.HTCLIENT;
        }

        /// <summary>
        /// Replaces the whole content of a layered window with the bitmap's per-pixel alpha. The
        /// bitmap is placed at the window's current screen position and sized to the window
        /// rectangle.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void DrawImageLayered(this IntPtr hWnd, Bitmap image)
        {
            if (hWnd == IntPtr.Zero || image == null)
                return;

            var oldBitmap = IntPtr.Zero;
            var hbitmap = IntPtr.Zero;
            // The screen DC and a compatible memory DC are created before the try, so the finally
            // block releases them on every path, including the early return below.
            var screenDc = NativeMethods.GetDC(IntPtr.Zero);
            var memoryDc = NativeMethods.CreateCompatibleDC(screenDc);
            try
            {
                var windowRect = default(NativeMethods.RECT);
                if (!NativeMethods.GetWindowRect(hWnd, ref windowRect))
                    return;

                var sourcePos = NativeMethods.POINT.Empty;
                var topPos = (NativeMethods.POINT)windowRect.Location;
                var bitmapSize = (NativeMethods.SIZE)windowRect.Size;

                // A constant alpha of 255 adds no global fade. An AlphaFormat of 1 makes
                // UpdateLayeredWindow use each pixel's own alpha channel.
                var blendFunction = default(NativeMethods.BlendFunction);
                blendFunction.BlendOp = 0;
                blendFunction.BlendFlags = 0;
                blendFunction.SourceConstantAlpha = byte.MaxValue;
                blendFunction.AlphaFormat = 1;

                // A fully transparent background colour is used for the GDI bitmap, so alpha in
                // the image is preserved.
                hbitmap = image.GetHbitmap(Color.FromArgb(0));
                oldBitmap = NativeMethods.SelectObject(memoryDc, hbitmap);

                NativeMethods.UpdateLayeredWindow(hWnd, screenDc, ref topPos, ref bitmapSize, memoryDc,
                    ref sourcePos, 0u, ref blendFunction, NativeMethods.UpdateLayeredWindowFlags.ULW_ALPHA);
            }
            finally
            {
                if (hbitmap != IntPtr.Zero)
                {
                    // The previous bitmap is selected back into the memory DC before the GDI
                    // bitmap is deleted, because a GDI object must not be deleted while it is
                    // still selected into a DC.
                    NativeMethods.SelectObject(memoryDc, oldBitmap);
                    NativeMethods.DeleteObject(hbitmap);
                }
                NativeMethods.ReleaseDC(IntPtr.Zero, screenDc);
                NativeMethods.DeleteDC(memoryDc);
            }
        }

        /// <summary>
        /// Despite its parameter, the search starts at 24 and steps down by 0.5, so there are at
        /// most 48 trial sizes. It returns the first size at which the text fits, and returns
        /// initEmSize only when the text is empty, nothing fits, or an error occurs.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static float AdjustFontSize(this Control control, float initEmSize, float reservedWidth = 32f)
        {
            try
            {
                if (control != null)
                {
                    var text = control.Text;
                    if (!string.IsNullOrEmpty(text))
                    {
                        var font = control.Font;
                        // Example: a client width of 200 with the default reserve of 32 gives
                        // maxWidth 168. Sizes are tried from 24 downward until the measured width
                        // is under 168.
                        var maxWidth = control.ClientRectangle.Width - reservedWidth;
                        var graphics = control.CreateGraphics();
                        try
                        {
                            for (var em = 24f; em > 0f; em -= 0.5f)
                            {
                                var trialFont = new Font(font.FontFamily, em, font.Style,
                                    font.Unit, font.GdiCharSet, font.GdiVerticalFont);
                                try
                                {
                                    var sizeF = graphics.MeasureString(text, trialFont);
                                    if (sizeF.Width < maxWidth)
                                    {
                                        // The size is read before the finally block disposes the
                                        // trial font.
                                        return trialFont.Size;
                                    }
                                }
                                finally
                                {
                                    trialFont?.Dispose();
                                }
                            }
                        }
                        finally
                        {
                            graphics?.Dispose();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Log.W(ex);
            }
            return initEmSize;
        }

        /// <summary>
        /// Freeze calls nest. Only the first freeze turns redraw off, and only the matching last
        /// unfreeze turns it back on and repaints. Example: freeze, freeze, unfreeze, unfreeze
        /// moves the counter 0→1→2→1→0, and the messages are sent on the first and last steps only.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void FreezePainting(this Control control, bool isToFreeze)
        {
            if (control == null)
                throw new ArgumentNullException(4182.TtS());

            if (!FreezeCounters.ContainsKey(control))
                FreezeCounters.TryAdd(control, 0);

            // A freeze is counted only when the handle exists and the control is visible. A later
            // unfreeze that finds the counter at 0 returns early instead of going negative.
            if (isToFreeze && control.IsHandleCreated && control.Visible)
            {
                var count = FreezeCounters[control];
                FreezeCounters[control] = count + 1;
                if (count == 0)
                {
                    NativeMethods.SendMessage(new HandleRef(control, control.Handle),
                        NativeMethods.WindowMessages.WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero);
                }
            }

            if (!isToFreeze)
            {
                if (FreezeCounters[control] == 0)
                    return;

                var count = FreezeCounters[control] - 1;
                FreezeCounters[control] = count;
                if (count == 0)
                {
                    NativeMethods.SendMessage(new HandleRef(control, control.Handle),
                        NativeMethods.WindowMessages.WM_SETREDRAW, new IntPtr(1), IntPtr.Zero);
                    // Once redraw is back on, the control, its frame and all children are
                    // invalidated and erased, so changes made while frozen are painted.
                    NativeMethods.RedrawWindow(new HandleRef(control, control.Handle), IntPtr.Zero,
                        NativeMethods.NullHandleRef,
                        NativeMethods.RedrawWindows.Invalidate | NativeMethods.RedrawWindows.Erase |
                        NativeMethods.RedrawWindows.AllChildren | NativeMethods.RedrawWindows.Frame);
                }
            }
        }

        /// <summary>
        /// A null watermark is sent as an empty string. Reading control.Handle creates the window
        /// handle if it does not exist yet.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SetWatermark(this Control control, string watermark = null, bool showFocused = false)
        {
            var handleRef = new HandleRef(control, control.Handle);
            var text = watermark;
            if (watermark == null)
            {
                text = string.Empty;
            }
            NativeMethods.SendMessage(handleRef, (NativeMethods.WindowMessages) EmSetCueBanner, showFocused, text);
        }
    }
}
