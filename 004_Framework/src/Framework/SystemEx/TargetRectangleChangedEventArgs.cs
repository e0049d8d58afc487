using System;
using System.Drawing;
using System.Xml.Serialization;

namespace Framework.SystemEx
{
    /// <summary>
    /// Event arguments usually invoked on TargetRectangularChangedEvent.
    /// </summary>
	public class TargetRectangleChangedEventArgs : EventArgs
	{
        /// <summary>
        /// Gets/sets new new value of target rectangle.
        /// </summary>
		public System.Drawing.RectangleF NewValue { get; set; }

        /// <summary>
        /// Gets/set old value of target rectangle.
        /// </summary>
		public System.Drawing.RectangleF OldValue { get; set; }

        /// <summary>
        /// Creates new instance of this class.
        /// </summary>
        /// <param name="oldValue">
        /// Value of target rectangle before changing.
        ///  </param>
        /// <param name="newValue">
        /// New value of target rectangle.
        /// </param>
		public TargetRectangleChangedEventArgs(RectangleF oldValue, RectangleF newValue)
		{
			// RectangleF is a value type, so both properties hold their own copies. Later changes
			// to the sender's rectangle do not alter them. Nothing checks that the two values
			// differ.
			NewValue = newValue;
			OldValue = oldValue;
		}

    }
}
