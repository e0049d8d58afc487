/*
 * Extends WinForms text boxes, combo boxes and buttons with features reached through window
 * messages or non-public ButtonBase members. Cue banners and balloon tips are sent straight to the
 * control's native window, and reading Control.Handle creates that window if it does not exist
 * yet. The button helpers call private ButtonBase methods that are found by reflection once, when
 * the class is first used. They fall back to defaults when a call returns nothing of the expected
 * type.
 */
#nullable enable
using System;
using System.Collections.Concurrent;
using System.Drawing;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Framework.NativeMethod;
using NativeMethods = Framework.NativeMethod.NativeMethods;

#pragma warning disable 618

namespace Framework.Extension {
    public static class ControlExt2 {
        private static readonly ConcurrentDictionary<Control, int> GetButtonPadding = new ConcurrentDictionary<Control, int>();

        private static readonly PropertyInfo Prop_ButtonBaseAdapter =
            typeof(ButtonBase).GetProperty("ButtonBaseAdapter", BindingFlags.NonPublic | BindingFlags.Instance)!;

        /// <summary>
        /// The method name is read from the string table by index. The trailing ! only suppresses
        /// the nullable warning and does not check that the lookup found a method.
        /// </summary>
        private static readonly MethodInfo Method_CreateStringFormat =
            typeof(ButtonBase).GetMethod(global::Localization.StringLookup.GetString(4226), BindingFlags.NonPublic | BindingFlags.Instance)!;

        private static readonly MethodInfo Method_CreateTextFormatFlags =
            typeof(ButtonBase).GetMethod(global::Localization.StringLookup.GetString(4266), BindingFlags.NonPublic | BindingFlags.Instance)!;

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void SendCueBanner(this HandleRef handle, string? cue = null, bool showFocused = false) {
            // With showFocused true, the cue stays visible while the box has focus. A null cue is
            // sent as an empty string, so no banner text is shown.
            NativeMethod.NativeMethods.SendMessage(handle, NativeMethod.NativeMethods.WindowMessages.EM_SETCUEBANNER, showFocused, cue ?? string.Empty);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SetCueBanner(this ComboBox control, string? cue = null, bool showFocused = false) {
            // CB_SETCUEBANNER takes no focus flag: its wParam must be zero.
            NativeMethod.NativeMethods.SendMessage(new HandleRef(control, control.Handle), NativeMethod.NativeMethods.WindowMessages.CB_SETCUEBANNER, false, cue ?? string.Empty);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SetCueBanner(this TextBox control, string? cue = null, bool showFocused = false) {
            // HandleRef keeps the control reachable by the garbage collector until the native call
            // returns.
            SendCueBanner(new HandleRef(control, control.Handle), cue, showFocused);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void SendBalloonTip(this HandleRef handle, string? text = null, string? title = null, ToolTipIcon icon = ToolTipIcon.None) {
            // ToolTipIcon's None, Info, Warning and Error are the TTI_ values 0 to 3.
            var tip = new NativeMethod.NativeMethods.EDITBALLOONTIP {
                cbStruct = Marshal.SizeOf(typeof(NativeMethod.NativeMethods.EDITBALLOONTIP)),
                pszTitle = title ?? string.Empty,
                pszText = text ?? string.Empty,
                ttiIcon = (int)icon
            };
            // cbStruct gives the control the marshaled size of the struct, which Win32 expects in
            // that field before it reads the title, text and icon passed by reference.
            NativeMethod.NativeMethods.SendMessage(handle, NativeMethod.NativeMethods.WindowMessages.EM_SHOWBALLOONTIP, IntPtr.Zero, ref tip);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ShowBalloonTip(this ComboBox control, string? text = null, string? title = null, ToolTipIcon icon = ToolTipIcon.None) {
            // The tip goes to the combo box's edit child window.
            SendBalloonTip(new HandleRef(control, NativeMethod.NativeMethods.FindWindowEx(control.Handle, IntPtr.Zero, "Edit", null)), text, title, icon);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ShowBalloonTip(this TextBox control, string? text = null, string? title = null, ToolTipIcon icon = ToolTipIcon.None) {
            SendBalloonTip(new HandleRef(control, control.Handle), text, title, icon);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        // ReSharper disable once InconsistentNaming
        public static StringFormat CreateStringFormat(this ButtonBase button) {
            // The private method takes no arguments. If it returns null or something other than a
            // StringFormat, GenericDefault is returned instead.
            return Method_CreateStringFormat.Invoke(button, new object[0]) as StringFormat
            ?? StringFormat.GenericDefault;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        // ReSharper disable once InconsistentNaming
        public static TextFormatFlags CreateTextFormatFlags(this ButtonBase button) {
            // The returned enum arrives boxed, and the pattern unboxes it. Null or any other type
            // falls through to TextFormatFlags.Default.
            if (Method_CreateTextFormatFlags.Invoke(button, new object[0]) is TextFormatFlags flags) {
                return flags;
            }
            return TextFormatFlags.Default;
        }
    }
}
