/*
 * Holds the settings for drawing a rounded rectangle: its bounds and corner radius, a fill brush,
 * a two-colour shadow with a width, an outer and an inner border pen, and horizontal and vertical
 * scale factors. It is a plain mutable bag: each property reads and writes its own field with no
 * checks, and the only logic is the constructor, which sets both scale factors to 1. Every other
 * setting keeps its type default until assigned, so flags start false, widths and factors at 0,
 * colours at Color.Empty and brushes and pens at null.
 */
namespace Framework.Extension
{
    using System.Drawing;
    using System.Runtime.CompilerServices;

    public class RoundRectangleArgs
    {
        /// <summary>
        /// Backing fields are hidden from the debugger so only the matching properties appear in
        /// debugger views.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.RectangleF rectangle;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private Framework.Extension.ArcRadiusF cornerRadius;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float radiusFactor;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool drawBackground;
        /// <summary>
        /// Only a reference is held; nothing in this class creates or disposes the brush, so
        /// whoever assigns it keeps ownership of it.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.Brush backgroundBrush;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool drawShadow;
        /// <summary>
        /// Color is a struct, so each assignment stores a copy; until set, both shadow colours are
        /// Color.Empty and ShadowWidth is 0.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.Color shadowColorInner;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.Color shadowColorOuter;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float shadowWidth;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool drawBorder;
        /// <summary>
        /// As with the brush, both pens are held by reference only and never disposed here, so the
        /// caller that supplies them remains responsible for them.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.Pen borderPen;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private bool drawInnerBorder;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private System.Drawing.Pen innerBorderPen;
        /// <summary>
        /// The two scale factors are the only fields not left at their type default; the
        /// constructor sets both to 1.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float scaleX;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private float scaleY;
        /// <summary>
        /// RectangleF is a struct, so this getter returns a copy; changing X or Width on the
        /// returned value leaves the stored rectangle untouched, and a whole new rectangle must be
        /// assigned instead.
        /// </summary>
        public System.Drawing.RectangleF Rectangle
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.rectangle; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.rectangle = value; }
        }
        public Framework.Extension.ArcRadiusF CornerRadius
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.cornerRadius; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.cornerRadius = value; }
        }
        public float RadiusFactor
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.radiusFactor; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.radiusFactor = value; }
        }
        /// <summary>
        /// Each Draw flag is independent of its brush or pen: setting it true does not check that
        /// the matching brush or pen is set, and clearing it leaves that object assigned.
        /// </summary>
        public bool DrawBackground
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.drawBackground; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.drawBackground = value; }
        }
        public System.Drawing.Brush BackgroundBrush
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.backgroundBrush; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.backgroundBrush = value; }
        }
        public bool DrawShadow
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.drawShadow; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.drawShadow = value; }
        }
        public System.Drawing.Color ShadowColorInner
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.shadowColorInner; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.shadowColorInner = value; }
        }
        public System.Drawing.Color ShadowColorOuter
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.shadowColorOuter; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.shadowColorOuter = value; }
        }
        public float ShadowWidth
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.shadowWidth; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.shadowWidth = value; }
        }
        public bool DrawBorder
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.drawBorder; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.drawBorder = value; }
        }
        public System.Drawing.Pen BorderPen
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.borderPen; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.borderPen = value; }
        }
        public bool DrawInnerBorder
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.drawInnerBorder; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.drawInnerBorder = value; }
        }
        public System.Drawing.Pen InnerBorderPen
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.innerBorderPen; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.innerBorderPen = value; }
        }
        public float ScaleX
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.scaleX; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.scaleX = value; }
        }
        public float ScaleY
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.scaleY; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { this.scaleY = value; }
        }
        /// <summary>
        /// Runs no validation and assigns no brushes, pens or colours, so a new instance has every
        /// Draw flag false and no objects to draw with.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public RoundRectangleArgs()
        {
            // ScaleY is set first so ScaleX can copy it; without these lines both would stay at
            // the float default of 0.
            this.ScaleY = 1.0f;
            this.ScaleX = this.ScaleY;
        }
    }
}
