/*
 * Event data describing one rectangle change: the position of the changed target, with its float
 * rectangle before and after the change. The constructor sets all three values once, and the
 * private setters keep event handlers from altering them.
 */
using System;
using System.Drawing;
using System.Diagnostics;

namespace Framework.SystemEx
{
    public class OneTargetRectangleChangedEventArgs : EventArgs
    {
        #region プロパティ
        #region Index
        /// <summary>
        /// The backing field is hidden from the debugger, so only the Index property is shown.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int index;
        /// <summary>
        /// The constructor stores this without any check, so any int, including a negative one,
        /// reaches handlers unchanged.
        /// </summary>
        public int Index
        {
            get
            {
                return this.index;
            }
            private set
            {
                this.index = value;
            }
        }
        #endregion
        #region OldValue
        /// <summary>
        /// 変更される前の値を取得する。
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RectangleF oldValue;
        public RectangleF OldValue
        {
            get
            {
                return this.oldValue;
            }
            private set
            {
                this.oldValue = value;
            }
        }
        #endregion
        #region NewValue
        /// <summary>
        /// 変更された後の値を取得する。
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private RectangleF newValue;
        public RectangleF NewValue
        {
            get
            {
                return this.newValue;
            }
            private set
            {
                this.newValue = value;
            }
        }
        #endregion
        #endregion
        #region 構築・消滅
        /// <summary>
        /// 指定した値で初期化が行われる。
        /// </summary>
        public OneTargetRectangleChangedEventArgs(int index, RectangleF oldValue, RectangleF newValue)
            : base()
        {
            Index = index;
            // Old and new values are stored exactly as passed; nothing compares them, so equal
            // rectangles are still reported.
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }
        #endregion
    }
}
